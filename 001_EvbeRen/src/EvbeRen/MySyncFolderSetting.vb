' Holds the designer-managed part of a settings form: the event-wired control fields, the
' components container, and a Dispose override that releases that container before the base form
' is disposed.
Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class MySyncFolderSetting
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are disposed only on an explicit dispose with a created container;
        ' when disposing is False, managed components are left alone.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' Base disposal runs last in every case.
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    Friend WithEvents GroupBox_General_SyncSetting As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' These check boxes are IntegralUI controls, not Windows Forms ones, so their members follow
    ''' that library's API.
    ''' </summary>
    Friend WithEvents CheckBox_CreateShortcut As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowPop As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowOverlayIcon As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_AutoSync As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents GroupBox_Language As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox_LanguageV As System.Windows.Forms.ComboBox
    Friend WithEvents Label_RebootNeed As System.Windows.Forms.Label
    Friend WithEvents ComboBox_Language As System.Windows.Forms.ComboBox
    Friend WithEvents Button_SelectiveSync As System.Windows.Forms.Button
    Friend WithEvents Label_AdvSyncSetting As System.Windows.Forms.Label
    Friend WithEvents Label_AdvSyncSettingW As System.Windows.Forms.Label
    Friend WithEvents PictureBox_AdvSyncSettingW As System.Windows.Forms.PictureBox

    Private m_o As Point
End Class
End Namespace
