' Declares the fields of a designer-generated Windows Forms window: WithEvents references to its
' group boxes, labels, buttons, check boxes, numeric inputs, link labels and picture boxes, plus
' private loading flags, size values, show-state counters and a public logout event.
Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class AWSNPSetting
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' WithEvents lets Handles clauses in any part of this partial class bind directly to these
    ''' controls' events.
    ''' </summary>
    Friend WithEvents GroupBox_Sel_BusinessFolder As GroupBox
    Friend WithEvents PictureBox3 As PictureBox
    Friend WithEvents Label3 As Label
    Friend WithEvents Button_Sel_BusinessFolder As Button
    Friend WithEvents Label_Sel_BusinessFolder As Label
    Friend WithEvents GroupBox_SetPath_BusinessFolder As GroupBox
    Friend WithEvents Button_Change_BusinessFolder As Button
    Friend WithEvents Label_BusinessFolder_Path As Label
    Friend WithEvents GroupBox_Business_Reflash As GroupBox
    Friend WithEvents Label_Business_Reflash As Label
    Friend WithEvents Button_Business_Reflash As Button
    Friend WithEvents LinkLabel_MoreInfo As LinkLabel
    Friend WithEvents GroupBox_Setting As GroupBox
    Friend WithEvents CheckBox_AutoRun As CheckBox
    Friend WithEvents Button_Chang_Pwd As Button
    Friend WithEvents GroupBox_VirusWarning As GroupBox
    Friend WithEvents Label_FileExtChange As Label
    Friend WithEvents Label_ManyFileDel_Secs As Label
    Friend WithEvents Label_ManyFileDel_Files As Label
    ''' <summary>
    ''' The two numeric inputs sit beside CheckBox_ManyFileDel and its seconds and files labels.
    ''' </summary>
    Friend WithEvents NumericUpDown_ManyFileDel_Secs As NumericUpDown
    Friend WithEvents NumericUpDown_ManyFileDel_FileCount As NumericUpDown
    Friend WithEvents CheckBox_FileExtChange As CheckBox
    Friend WithEvents CheckBox_ManyFileDel As CheckBox
    Friend WithEvents LinkLabel_VirusWarning As LinkLabel
    Friend WithEvents PictureBox_BuyNow As PictureBox
    Friend WithEvents Button_modify_files_check As Button
    ''' <summary>
    ''' Public, so a caller can set it before the form is shown; its type is nested in this class.
    ''' </summary>
    Public ShowTabInFirstRun As AWSNPSetting.ShowTabKind

    ''' <summary>
    ''' Boolean fields start as False until code sets them.
    ''' </summary>
    Private loadingSetting As Boolean

    Private SettingFormWidth As Integer
    Private SettingFormHeight As Integer

    Private GroupD As Integer

    Private LinkLabeHideWording As String
    Private LinkLabeShowWording As String

    Dim bmHomeCloud As Bitmap 'Home Logo

    'Tab
    Dim imageList_TabIcon As ImageList

    Private formLoading As Boolean

    Private last_is_new_user_promote As DateTime

    Private LoadNetworkSettingOK As Boolean

    Private m_o As Point

    Private LanguageChange As Boolean

#Region "Show State"
    ''' <summary>
    ''' ReadOnly fields can be assigned only here or in a constructor; otherwise they stay 0.
    ''' </summary>
    Private ReadOnly ShowServiceStateMaxB As Integer
    Private ReadOnly ShowBackupStateMaxB As Integer
    Private ReadOnly ShowMainStateMaxB As Integer
    Private ReadOnly ShowServiceStateMaxS As Integer
    Private ReadOnly ShowBackupStateMaxS As Integer
    Private ReadOnly ShowMainStateMaxS As Integer

    ''' <summary>
    ''' Each state (service, backup, main) has a writable maximum next to the B and S read-only
    ''' values and its own counter.
    ''' </summary>
    Private ShowServiceStateMax As Integer
    Private ShowBackupStateMax As Integer
    Private ShowMainStateMax As Integer

    Private ShowServiceState_Count As Integer
    Private ShowBackupState_Count As Integer
    Private ShowMainState_Count As Integer

#End Region

    ''' <summary>
    ''' Listeners attach with AddHandler or Handles, and the form raises it with RaiseEvent.
    ''' </summary>
    Public Event Event_LogOut As Event_LogOutEventHandler

End Class
End Namespace
