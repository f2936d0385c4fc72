Imports LidorSystems.IntegralUI
Imports LidorSystems.IntegralUI.Style
Imports LidorSystems.IntegralUI.Lists.Style
Imports LidorSystems.IntegralUI.Controls.Style
Imports LidorSystems.IntegralUI.Containers.Style

Namespace EvbeRen
Partial Class BackupSetting
    Inherits System.Windows.Forms.Form

    'NOTE: 以下為 Windows Form 設計工具所需的程序
    'Windows Form 設計工具採用這個程序進行修改。
    '請使用 Windows Form 設計工具進行修改，不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(BackupSetting))
        Dim TabControl_Backup_DisabledPageStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim ControlFormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim BorderCornerShape1 As LidorSystems.IntegralUI.Style.BorderCornerShape = New LidorSystems.IntegralUI.Style.BorderCornerShape
        Dim TabControl_Backup_HoverPageStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim TabControl_Backup_NormalPageStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim TabControl_Backup_SelectedPageStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim TabPage_Status_FormatStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageFormatStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageFormatStyle
        Dim TabControl_Backup_TabStripButtonFormatStyle1 As LidorSystems.IntegralUI.Controls.Style.CommandButtonFormatStyle = New LidorSystems.IntegralUI.Controls.Style.CommandButtonFormatStyle
        Dim TabControl_Backup_TabStripStyle1 As LidorSystems.IntegralUI.Containers.Style.TabStripStyle = New LidorSystems.IntegralUI.Containers.Style.TabStripStyle
        Dim TabControl_Backup_ToolTipStyle1 As LidorSystems.IntegralUI.Controls.Style.ToolTipStyle = New LidorSystems.IntegralUI.Controls.Style.ToolTipStyle
        Dim CheckBox_ShowOverlayIcon_CheckButtonStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim CheckBox_ShowOverlayIcon_ColorStyle1 As LidorSystems.IntegralUI.Style.ControlColorStyle = New LidorSystems.IntegralUI.Style.ControlColorStyle
        Dim CheckBox_ShowOverlayIcon_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim CheckBox_ShowPop_BackupFinish_CheckButtonStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim CheckBox_ShowPop_BackupFinish_ColorStyle1 As LidorSystems.IntegralUI.Style.ControlColorStyle = New LidorSystems.IntegralUI.Style.ControlColorStyle
        Dim CheckBox_ShowPop_BackupFinish_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim CheckBox_ShowPop_Schedule_CheckButtonStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim CheckBox_ShowPop_Schedule_ColorStyle1 As LidorSystems.IntegralUI.Style.ControlColorStyle = New LidorSystems.IntegralUI.Style.ControlColorStyle
        Dim CheckBox_ShowPop_Schedule_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim CheckBox_ShowPop_NotBackup_CheckButtonStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim CheckBox_ShowPop_NotBackup_ColorStyle1 As LidorSystems.IntegralUI.Style.ControlColorStyle = New LidorSystems.IntegralUI.Style.ControlColorStyle
        Dim CheckBox_ShowPop_NotBackup_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim ListBox_FileType_CheckBoxStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim ListBox_FileType_ItemFormatStyle1 As LidorSystems.IntegralUI.Lists.Style.ListItemFormatStyle = New LidorSystems.IntegralUI.Lists.Style.ListItemFormatStyle
        Dim ListBox_FileType_SelectedItemStyle1 As LidorSystems.IntegralUI.Lists.Style.ListItemColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListItemColorStyle
        Dim TabControl_Backup_PageFormatStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageFormatStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageFormatStyle
        Dim ProgressBar_NowBackup_ColorStyle1 As LidorSystems.IntegralUI.Controls.Style.ProgressBarColorStyle = New LidorSystems.IntegralUI.Controls.Style.ProgressBarColorStyle
        Dim ProgressBar_NowBackup_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim ProgressBar_AllBackup_ColorStyle1 As LidorSystems.IntegralUI.Controls.Style.ProgressBarColorStyle = New LidorSystems.IntegralUI.Controls.Style.ProgressBarColorStyle
        Dim ProgressBar_AllBackup_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim ListView_Rules_ColorStyle1 As LidorSystems.IntegralUI.Lists.Style.ListViewColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListViewColorStyle
        Dim ListView_Rules_ColumnFormatStyle1 As LidorSystems.IntegralUI.Lists.Style.ListColumnFormatStyle = New LidorSystems.IntegralUI.Lists.Style.ListColumnFormatStyle
        Dim ListView_Rules_Column1 As LidorSystems.IntegralUI.Lists.ListViewColumn = New LidorSystems.IntegralUI.Lists.ListViewColumn
        Dim ListView_Rules_Column2 As LidorSystems.IntegralUI.Lists.ListViewColumn = New LidorSystems.IntegralUI.Lists.ListViewColumn
        Dim ListView_Rules_Column3 As LidorSystems.IntegralUI.Lists.ListViewColumn = New LidorSystems.IntegralUI.Lists.ListViewColumn
        Dim ListView_Rules_Column4 As LidorSystems.IntegralUI.Lists.ListViewColumn = New LidorSystems.IntegralUI.Lists.ListViewColumn
        Dim ListView_Rules_Column5 As LidorSystems.IntegralUI.Lists.ListViewColumn = New LidorSystems.IntegralUI.Lists.ListViewColumn
        Dim ListView_Rules_FormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim ListView_Rules_GroupFormatStyle1 As LidorSystems.IntegralUI.Lists.Style.ListViewGroupFormatStyle = New LidorSystems.IntegralUI.Lists.Style.ListViewGroupFormatStyle
        Dim ListView_Rules_ItemFormatStyle1 As LidorSystems.IntegralUI.Lists.Style.ListItemFormatStyle = New LidorSystems.IntegralUI.Lists.Style.ListItemFormatStyle
        Dim ListView_Rules_NormalColumnStyle1 As LidorSystems.IntegralUI.Lists.Style.ListColumnColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListColumnColorStyle
        Dim ListView_Rules_SelectedColumnStyle1 As LidorSystems.IntegralUI.Lists.Style.ListColumnColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListColumnColorStyle
        Dim ListView_Rules_SubItemFormatStyle1 As LidorSystems.IntegralUI.Lists.Style.ListItemFormatStyle = New LidorSystems.IntegralUI.Lists.Style.ListItemFormatStyle
        Dim ListView_Rules_ToolTipStyle1 As LidorSystems.IntegralUI.Controls.Style.ToolTipStyle = New LidorSystems.IntegralUI.Controls.Style.ToolTipStyle
        Dim ListBox_SelectDays_CheckBoxStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim ListBox_SelectDays_ColorStyle1 As LidorSystems.IntegralUI.Lists.Style.ListBoxColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListBoxColorStyle
        Dim ListBoxItem1 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBoxItem2 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBoxItem3 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBoxItem4 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBoxItem5 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBoxItem6 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBoxItem7 As LidorSystems.IntegralUI.Lists.ListBoxItem = New LidorSystems.IntegralUI.Lists.ListBoxItem
        Dim ListBox_SelectDays_SelectedItemStyle1 As LidorSystems.IntegralUI.Lists.Style.ListItemColorStyle = New LidorSystems.IntegralUI.Lists.Style.ListItemColorStyle
        Me.TabControl_Backup = New LidorSystems.IntegralUI.Containers.TabControl
        Me.TabPage_AdvSetting = New LidorSystems.IntegralUI.Containers.TabPage
        Me.CheckBox_ShowOverlayIcon = New LidorSystems.IntegralUI.Controls.CheckBox
        Me.CheckBox_ShowPop_BackupFinish = New LidorSystems.IntegralUI.Controls.CheckBox
        Me.CheckBox_ShowPop_Schedule = New LidorSystems.IntegralUI.Controls.CheckBox
        Me.CheckBox_ShowPop_NotBackup = New LidorSystems.IntegralUI.Controls.CheckBox
        Me.TrackBar_ShowPop_NotBackup = New System.Windows.Forms.TrackBar
        Me.ListBox_FileType = New LidorSystems.IntegralUI.Lists.ListBox
        Me.Button_Add = New System.Windows.Forms.Button
        Me.TextBox_FileType = New System.Windows.Forms.TextBox
        Me.Label_EnterFileType = New System.Windows.Forms.Label
        Me.Label_FileType = New System.Windows.Forms.Label
        Me.TabPage_Status = New LidorSystems.IntegralUI.Containers.TabPage
        Me.Label_W = New System.Windows.Forms.LinkLabel
        Me.Label_NowBackupFile = New System.Windows.Forms.Label
        Me.Label_Backup_NowState = New System.Windows.Forms.Label
        Me.Label_NB_BackedUp = New System.Windows.Forms.Label
        Me.Label_NB_PV = New System.Windows.Forms.Label
        Me.ProgressBar_NowBackup = New LidorSystems.IntegralUI.Controls.ProgressBar
        Me.Label_NowBackupFileSize = New System.Windows.Forms.Label
        Me.Label_AB_BackedUp = New System.Windows.Forms.Label
        Me.Label_AB_BackedUpV = New System.Windows.Forms.Label
        Me.Label_AB_PendingV = New System.Windows.Forms.Label
        Me.Label_AB_Pending = New System.Windows.Forms.Label
        Me.Label_SyncNowFileNameL = New System.Windows.Forms.Label
        Me.Button_PauseBackup = New System.Windows.Forms.Button
        Me.Label_AB_PV = New System.Windows.Forms.Label
        Me.ProgressBar_AllBackup = New LidorSystems.IntegralUI.Controls.ProgressBar
        Me.TabPage_Rules = New LidorSystems.IntegralUI.Containers.TabPage
        Me.ListView_Rules = New LidorSystems.IntegralUI.Lists.ListView
        Me.Button_AddFile = New System.Windows.Forms.Button
        Me.Button_AddFolder = New System.Windows.Forms.Button
        Me.Label_RulesTitle = New System.Windows.Forms.Label
        Me.TabPage_Schedule = New LidorSystems.IntegralUI.Containers.TabPage
        Me.RadioButton_ScheduleBackup = New System.Windows.Forms.RadioButton
        Me.RadioButton_ContinousBackup = New System.Windows.Forms.RadioButton
        Me.Label1 = New System.Windows.Forms.Label
        Me.ComboBox_To = New System.Windows.Forms.ComboBox
        Me.ComboBox_From = New System.Windows.Forms.ComboBox
        Me.Label_Shcedule_To = New System.Windows.Forms.Label
        Me.Label_Shcedule_From = New System.Windows.Forms.Label
        Me.ListBox_SelectDays = New LidorSystems.IntegralUI.Lists.ListBox
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.LinkLabel_Help = New System.Windows.Forms.LinkLabel
        Me.Button_Cancel = New System.Windows.Forms.Button
        Me.Button_OK = New System.Windows.Forms.Button
        Me.Label_NowSync_PV = New System.Windows.Forms.Label
        Me.Button_SyncNow = New System.Windows.Forms.Button
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        CType(Me.TabControl_Backup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl_Backup.SuspendLayout()
        Me.TabPage_AdvSetting.SuspendLayout()
        CType(Me.CheckBox_ShowOverlayIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBox_ShowPop_BackupFinish, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBox_ShowPop_Schedule, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBox_ShowPop_NotBackup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.TrackBar_ShowPop_NotBackup, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.ListBox_FileType, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_Status.SuspendLayout()
        CType(Me.ProgressBar_NowBackup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.ProgressBar_NowBackup.SuspendLayout()
        CType(Me.ProgressBar_AllBackup, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_Rules.SuspendLayout()
        CType(Me.ListView_Rules, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPage_Schedule.SuspendLayout()
        CType(Me.ListBox_SelectDays, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl_Backup
        '
        Me.TabControl_Backup.Controls.Add(Me.TabPage_Schedule)
        Me.TabControl_Backup.Cursor = System.Windows.Forms.Cursors.Default
        TabControl_Backup_DisabledPageStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(87, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.TabControl_Backup.DisabledPageStyle = TabControl_Backup_DisabledPageStyle1
        Me.TabControl_Backup.FadingSpeed = LidorSystems.IntegralUI.FadingSpeed.Slow
        BorderCornerShape1.BottomLeft = LidorSystems.IntegralUI.Style.CornerShape.Round1
        BorderCornerShape1.BottomRight = LidorSystems.IntegralUI.Style.CornerShape.Round1
        BorderCornerShape1.TopLeft = LidorSystems.IntegralUI.Style.CornerShape.Round1
        BorderCornerShape1.TopRight = LidorSystems.IntegralUI.Style.CornerShape.Round1
        ControlFormatStyle1.BorderCornerShape = BorderCornerShape1
        ControlFormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        ControlFormatStyle1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TabControl_Backup.FormatStyle = ControlFormatStyle1
        TabControl_Backup_HoverPageStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(87, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.TabControl_Backup.HoverPageStyle = TabControl_Backup_HoverPageStyle1
        Me.TabControl_Backup.Location = New System.Drawing.Point(5, 9)
        Me.TabControl_Backup.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl_Backup.Name = "TabControl_Backup"
        TabControl_Backup_NormalPageStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.TabControl_Backup.NormalPageStyle = TabControl_Backup_NormalPageStyle1
        TabControl_Backup_PageFormatStyle1.ContentSpacing = 0
        TabControl_Backup_PageFormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        TabControl_Backup_PageFormatStyle1.Padding = New System.Windows.Forms.Padding(15, 5, 15, 5)
        Me.TabControl_Backup.PageFormatStyle = TabControl_Backup_PageFormatStyle1
        Me.TabControl_Backup.Pages.AddRange(New Object() {Me.TabPage_Status, Me.TabPage_Rules, Me.TabPage_AdvSetting, Me.TabPage_Schedule})
        Me.TabControl_Backup.ScrollPos = New System.Drawing.Point(0, 0)
        Me.TabControl_Backup.SelectedPage = Me.TabPage_Schedule
        TabControl_Backup_SelectedPageStyle1.BackColor = System.Drawing.Color.White
        TabControl_Backup_SelectedPageStyle1.BackFadeColor = System.Drawing.Color.White
        TabControl_Backup_SelectedPageStyle1.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        TabControl_Backup_SelectedPageStyle1.FillStyle = LidorSystems.IntegralUI.Style.FillStyle.Gradient
        TabControl_Backup_SelectedPageStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.TabControl_Backup.SelectedPageStyle = TabControl_Backup_SelectedPageStyle1
        Me.TabControl_Backup.ShowDropMarker = False
        Me.TabControl_Backup.ShowToolBar = False
        Me.TabControl_Backup.ShowToolTips = True
        Me.TabControl_Backup.Size = New System.Drawing.Size(633, 369)
        Me.TabControl_Backup.TabCornerShape = LidorSystems.IntegralUI.Containers.TabCornerShape.Round1
        Me.TabControl_Backup.TabIndex = 67
        Me.TabControl_Backup.TabShape = LidorSystems.IntegralUI.Containers.TabShape.Round1
        Me.TabControl_Backup.TabSpacing = 0
        Me.TabControl_Backup.TabStop = False
        TabControl_Backup_TabStripButtonFormatStyle1.ContentSize = New System.Drawing.Size(0, 0)
        TabControl_Backup_TabStripButtonFormatStyle1.Spacing = 0
        TabControl_Backup_TabStripButtonFormatStyle1.Visibility = LidorSystems.IntegralUI.Controls.CommandButtonVisibility.Hide
        Me.TabControl_Backup.TabStripButtonFormatStyle = TabControl_Backup_TabStripButtonFormatStyle1
        TabControl_Backup_TabStripStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer))
        TabControl_Backup_TabStripStyle1.BackFadeColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer))
        TabControl_Backup_TabStripStyle1.FillStyle = LidorSystems.IntegralUI.Style.FillStyle.Gradient
        TabControl_Backup_TabStripStyle1.Padding = New System.Windows.Forms.Padding(0)
        Me.TabControl_Backup.TabStripStyle = TabControl_Backup_TabStripStyle1
        TabControl_Backup_ToolTipStyle1.BackFadeColor = System.Drawing.Color.White
        TabControl_Backup_ToolTipStyle1.InitialDelay = 100
        Me.TabControl_Backup.ToolTipStyle = TabControl_Backup_ToolTipStyle1
        Me.TabControl_Backup.VisualStyle = LidorSystems.IntegralUI.Style.VisualStyle.Custom
        '
        'TabPage_AdvSetting
        '
        Me.TabPage_AdvSetting.Controls.Add(Me.CheckBox_ShowOverlayIcon)
        Me.TabPage_AdvSetting.Controls.Add(Me.CheckBox_ShowPop_BackupFinish)
        Me.TabPage_AdvSetting.Controls.Add(Me.CheckBox_ShowPop_Schedule)
        Me.TabPage_AdvSetting.Controls.Add(Me.CheckBox_ShowPop_NotBackup)
        Me.TabPage_AdvSetting.Controls.Add(Me.TrackBar_ShowPop_NotBackup)
        Me.TabPage_AdvSetting.Controls.Add(Me.ListBox_FileType)
        Me.TabPage_AdvSetting.Controls.Add(Me.Button_Add)
        Me.TabPage_AdvSetting.Controls.Add(Me.TextBox_FileType)
        Me.TabPage_AdvSetting.Controls.Add(Me.Label_EnterFileType)
        Me.TabPage_AdvSetting.Controls.Add(Me.Label_FileType)
        Me.TabPage_AdvSetting.Location = New System.Drawing.Point(0, 0)
        Me.TabPage_AdvSetting.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage_AdvSetting.Name = "TabPage_AdvSetting"
        Me.TabPage_AdvSetting.Size = New System.Drawing.Size(0, 0)
        Me.TabPage_AdvSetting.TabIndex = 0
        Me.TabPage_AdvSetting.Text = "Advanced setting"
        Me.TabPage_AdvSetting.TextBounds = CType(resources.GetObject("TabPage_AdvSetting.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_AdvSetting.TextSize = New System.Drawing.SizeF(96.42008!, 16.00586!)
        '
        'CheckBox_ShowOverlayIcon
        '
        Me.CheckBox_ShowOverlayIcon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckBox_ShowOverlayIcon_CheckButtonStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.CheckBox_ShowOverlayIcon.CheckButtonStyle = CheckBox_ShowOverlayIcon_CheckButtonStyle1
        CheckBox_ShowOverlayIcon_ColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.CheckBox_ShowOverlayIcon.ColorStyle = CheckBox_ShowOverlayIcon_ColorStyle1
        CheckBox_ShowOverlayIcon_FormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.CheckBox_ShowOverlayIcon.FormatStyle = CheckBox_ShowOverlayIcon_FormatStyle1
        Me.CheckBox_ShowOverlayIcon.Location = New System.Drawing.Point(45, 8)
        Me.CheckBox_ShowOverlayIcon.Name = "CheckBox_ShowOverlayIcon"
        Me.CheckBox_ShowOverlayIcon.Size = New System.Drawing.Size(0, 35)
        Me.CheckBox_ShowOverlayIcon.TabIndex = 42
        Me.CheckBox_ShowOverlayIcon.Text = "Show colored status dots on my files and folders"
        Me.CheckBox_ShowOverlayIcon.Visible = False
        '
        'CheckBox_ShowPop_BackupFinish
        '
        Me.CheckBox_ShowPop_BackupFinish.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckBox_ShowPop_BackupFinish_CheckButtonStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.CheckBox_ShowPop_BackupFinish.CheckButtonStyle = CheckBox_ShowPop_BackupFinish_CheckButtonStyle1
        CheckBox_ShowPop_BackupFinish_ColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.CheckBox_ShowPop_BackupFinish.ColorStyle = CheckBox_ShowPop_BackupFinish_ColorStyle1
        CheckBox_ShowPop_BackupFinish_FormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.CheckBox_ShowPop_BackupFinish.FormatStyle = CheckBox_ShowPop_BackupFinish_FormatStyle1
        Me.CheckBox_ShowPop_BackupFinish.Location = New System.Drawing.Point(45, 48)
        Me.CheckBox_ShowPop_BackupFinish.Name = "CheckBox_ShowPop_BackupFinish"
        Me.CheckBox_ShowPop_BackupFinish.Size = New System.Drawing.Size(0, 35)
        Me.CheckBox_ShowPop_BackupFinish.TabIndex = 41
        Me.CheckBox_ShowPop_BackupFinish.Text = "Show pop up notification when every time when items have finish backed up"
        '
        'CheckBox_ShowPop_Schedule
        '
        Me.CheckBox_ShowPop_Schedule.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckBox_ShowPop_Schedule_CheckButtonStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.CheckBox_ShowPop_Schedule.CheckButtonStyle = CheckBox_ShowPop_Schedule_CheckButtonStyle1
        CheckBox_ShowPop_Schedule_ColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.CheckBox_ShowPop_Schedule.ColorStyle = CheckBox_ShowPop_Schedule_ColorStyle1
        CheckBox_ShowPop_Schedule_FormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.CheckBox_ShowPop_Schedule.FormatStyle = CheckBox_ShowPop_Schedule_FormatStyle1
        Me.CheckBox_ShowPop_Schedule.Location = New System.Drawing.Point(45, 89)
        Me.CheckBox_ShowPop_Schedule.Name = "CheckBox_ShowPop_Schedule"
        Me.CheckBox_ShowPop_Schedule.Size = New System.Drawing.Size(0, 34)
        Me.CheckBox_ShowPop_Schedule.TabIndex = 40
        Me.CheckBox_ShowPop_Schedule.Text = "Note me when starting and finishing backup schedule"
        '
        'CheckBox_ShowPop_NotBackup
        '
        Me.CheckBox_ShowPop_NotBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckBox_ShowPop_NotBackup_CheckButtonStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.CheckBox_ShowPop_NotBackup.CheckButtonStyle = CheckBox_ShowPop_NotBackup_CheckButtonStyle1
        CheckBox_ShowPop_NotBackup_ColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.CheckBox_ShowPop_NotBackup.ColorStyle = CheckBox_ShowPop_NotBackup_ColorStyle1
        CheckBox_ShowPop_NotBackup_FormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.CheckBox_ShowPop_NotBackup.FormatStyle = CheckBox_ShowPop_NotBackup_FormatStyle1
        Me.CheckBox_ShowPop_NotBackup.Location = New System.Drawing.Point(45, 130)
        Me.CheckBox_ShowPop_NotBackup.Name = "CheckBox_ShowPop_NotBackup"
        Me.CheckBox_ShowPop_NotBackup.Size = New System.Drawing.Size(0, 34)
        Me.CheckBox_ShowPop_NotBackup.TabIndex = 39
        Me.CheckBox_ShowPop_NotBackup.Text = "Alert me when backup hasn't happen in 7 days"
        '
        'TrackBar_ShowPop_NotBackup
        '
        Me.TrackBar_ShowPop_NotBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TrackBar_ShowPop_NotBackup.AutoSize = False
        Me.TrackBar_ShowPop_NotBackup.BackColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        Me.TrackBar_ShowPop_NotBackup.LargeChange = 1
        Me.TrackBar_ShowPop_NotBackup.Location = New System.Drawing.Point(75, 167)
        Me.TrackBar_ShowPop_NotBackup.Maximum = 14
        Me.TrackBar_ShowPop_NotBackup.Minimum = 1
        Me.TrackBar_ShowPop_NotBackup.Name = "TrackBar_ShowPop_NotBackup"
        Me.TrackBar_ShowPop_NotBackup.Size = New System.Drawing.Size(0, 18)
        Me.TrackBar_ShowPop_NotBackup.TabIndex = 38
        Me.TrackBar_ShowPop_NotBackup.Value = 7
        '
        'ListBox_FileType
        '
        Me.ListBox_FileType.CheckBoxes = True
        ListBox_FileType_CheckBoxStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.ListBox_FileType.CheckBoxStyle = ListBox_FileType_CheckBoxStyle1
        Me.ListBox_FileType.ContentPanel.BackColor = System.Drawing.Color.Transparent
        Me.ListBox_FileType.ContentPanel.Location = New System.Drawing.Point(3, 3)
        Me.ListBox_FileType.ContentPanel.Name = ""
        Me.ListBox_FileType.ContentPanel.Size = New System.Drawing.Size(171, 88)
        Me.ListBox_FileType.ContentPanel.TabIndex = 3
        Me.ListBox_FileType.ContentPanel.TabStop = False
        Me.ListBox_FileType.Cursor = System.Windows.Forms.Cursors.Default
        ListBox_FileType_ItemFormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListBox_FileType.ItemFormatStyle = ListBox_FileType_ItemFormatStyle1
        Me.ListBox_FileType.Location = New System.Drawing.Point(49, 229)
        Me.ListBox_FileType.Name = "ListBox_FileType"
        ListBox_FileType_SelectedItemStyle1.BackFadeColor = System.Drawing.Color.Transparent
        ListBox_FileType_SelectedItemStyle1.BorderColor = System.Drawing.Color.Transparent
        Me.ListBox_FileType.SelectedItemStyle = ListBox_FileType_SelectedItemStyle1
        Me.ListBox_FileType.Size = New System.Drawing.Size(177, 94)
        Me.ListBox_FileType.TabIndex = 37
        '
        'Button_Add
        '
        Me.Button_Add.BackColor = System.Drawing.SystemColors.Control
        Me.Button_Add.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Add.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_Add.Location = New System.Drawing.Point(301, 231)
        Me.Button_Add.Name = "Button_Add"
        Me.Button_Add.Size = New System.Drawing.Size(103, 26)
        Me.Button_Add.TabIndex = 36
        Me.Button_Add.Text = "Add"
        Me.Button_Add.UseVisualStyleBackColor = False
        '
        'TextBox_FileType
        '
        Me.TextBox_FileType.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.TextBox_FileType.Location = New System.Drawing.Point(231, 233)
        Me.TextBox_FileType.Name = "TextBox_FileType"
        Me.TextBox_FileType.Size = New System.Drawing.Size(68, 23)
        Me.TextBox_FileType.TabIndex = 35
        '
        'Label_EnterFileType
        '
        Me.Label_EnterFileType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_EnterFileType.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_EnterFileType.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_EnterFileType.Location = New System.Drawing.Point(230, 261)
        Me.Label_EnterFileType.Name = "Label_EnterFileType"
        Me.Label_EnterFileType.Size = New System.Drawing.Size(353, 62)
        Me.Label_EnterFileType.TabIndex = 34
        Me.Label_EnterFileType.Text = "Enter the file types you wish to exclude (The file extension, such as:. Jpg): "
        '
        'Label_FileType
        '
        Me.Label_FileType.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_FileType.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_FileType.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_FileType.Location = New System.Drawing.Point(49, 195)
        Me.Label_FileType.Name = "Label_FileType"
        Me.Label_FileType.Size = New System.Drawing.Size(0, 31)
        Me.Label_FileType.TabIndex = 33
        Me.Label_FileType.Text = "File types you have already excluded for backup"
        '
        'TabPage_Status
        '
        Me.TabPage_Status.Controls.Add(Me.Label_W)
        Me.TabPage_Status.Controls.Add(Me.Label_NowBackupFile)
        Me.TabPage_Status.Controls.Add(Me.Label_Backup_NowState)
        Me.TabPage_Status.Controls.Add(Me.Label_NB_BackedUp)
        Me.TabPage_Status.Controls.Add(Me.Label_NB_PV)
        Me.TabPage_Status.Controls.Add(Me.ProgressBar_NowBackup)
        Me.TabPage_Status.Controls.Add(Me.Label_AB_BackedUp)
        Me.TabPage_Status.Controls.Add(Me.Label_AB_BackedUpV)
        Me.TabPage_Status.Controls.Add(Me.Label_AB_PendingV)
        Me.TabPage_Status.Controls.Add(Me.Label_AB_Pending)
        Me.TabPage_Status.Controls.Add(Me.Label_SyncNowFileNameL)
        Me.TabPage_Status.Controls.Add(Me.Button_PauseBackup)
        Me.TabPage_Status.Controls.Add(Me.Label_AB_PV)
        Me.TabPage_Status.Controls.Add(Me.ProgressBar_AllBackup)
        TabPage_Status_FormatStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.TabPage_Status.FormatStyle = TabPage_Status_FormatStyle1
        Me.TabPage_Status.Location = New System.Drawing.Point(0, 0)
        Me.TabPage_Status.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage_Status.Name = "TabPage_Status"
        Me.TabPage_Status.Size = New System.Drawing.Size(0, 0)
        Me.TabPage_Status.TabIndex = 0
        Me.TabPage_Status.Text = "Status"
        Me.TabPage_Status.TextBounds = CType(resources.GetObject("TabPage_Status.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_Status.TextSize = New System.Drawing.SizeF(36.6237!, 16.00586!)
        '
        'Label_W
        '
        Me.Label_W.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_W.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_W.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label_W.Location = New System.Drawing.Point(27, 221)
        Me.Label_W.Name = "Label_W"
        Me.Label_W.Size = New System.Drawing.Size(0, 110)
        Me.Label_W.TabIndex = 83
        '
        'Label_NowBackupFile
        '
        Me.Label_NowBackupFile.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_NowBackupFile.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_NowBackupFile.Location = New System.Drawing.Point(34, 151)
        Me.Label_NowBackupFile.Name = "Label_NowBackupFile"
        Me.Label_NowBackupFile.Size = New System.Drawing.Size(418, 27)
        Me.Label_NowBackupFile.TabIndex = 82
        Me.Label_NowBackupFile.Text = "XXXXXXXXXXXX.JPG"
        '
        'Label_Backup_NowState
        '
        Me.Label_Backup_NowState.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_Backup_NowState.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Backup_NowState.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_Backup_NowState.Location = New System.Drawing.Point(27, 182)
        Me.Label_Backup_NowState.Name = "Label_Backup_NowState"
        Me.Label_Backup_NowState.Size = New System.Drawing.Size(0, 32)
        Me.Label_Backup_NowState.TabIndex = 81
        Me.Label_Backup_NowState.Text = "Estimated time for backup: 2days"
        '
        'Label_NB_BackedUp
        '
        Me.Label_NB_BackedUp.AutoSize = True
        Me.Label_NB_BackedUp.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_NB_BackedUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_NB_BackedUp.Location = New System.Drawing.Point(34, 132)
        Me.Label_NB_BackedUp.Name = "Label_NB_BackedUp"
        Me.Label_NB_BackedUp.Size = New System.Drawing.Size(101, 16)
        Me.Label_NB_BackedUp.TabIndex = 80
        Me.Label_NB_BackedUp.Text = "Now backed up:"
        '
        'Label_NB_PV
        '
        Me.Label_NB_PV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_NB_PV.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_NB_PV.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_NB_PV.Location = New System.Drawing.Point(-78, 110)
        Me.Label_NB_PV.Name = "Label_NB_PV"
        Me.Label_NB_PV.Size = New System.Drawing.Size(56, 13)
        Me.Label_NB_PV.TabIndex = 78
        Me.Label_NB_PV.Text = "40 %"
        '
        'ProgressBar_NowBackup
        '
        Me.ProgressBar_NowBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ProgressBar_NowBackup_ColorStyle1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(174, Byte), Integer))
        ProgressBar_NowBackup_ColorStyle1.FillStyle = LidorSystems.IntegralUI.Style.FillStyle.Gradient
        ProgressBar_NowBackup_ColorStyle1.ProgressColor = System.Drawing.Color.FromArgb(CType(CType(163, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(250, Byte), Integer))
        ProgressBar_NowBackup_ColorStyle1.ProgressFadeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(178, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.ProgressBar_NowBackup.ColorStyle = ProgressBar_NowBackup_ColorStyle1
        Me.ProgressBar_NowBackup.Controls.Add(Me.Label_NowBackupFileSize)
        ProgressBar_NowBackup_FormatStyle1.BorderCornerRadius = 5
        Me.ProgressBar_NowBackup.FormatStyle = ProgressBar_NowBackup_FormatStyle1
        Me.ProgressBar_NowBackup.Location = New System.Drawing.Point(29, 105)
        Me.ProgressBar_NowBackup.Name = "ProgressBar_NowBackup"
        Me.ProgressBar_NowBackup.Size = New System.Drawing.Size(0, 25)
        Me.ProgressBar_NowBackup.TabIndex = 77
        Me.ProgressBar_NowBackup.Value = 40
        Me.ProgressBar_NowBackup.VisualStyle = LidorSystems.IntegralUI.Style.VisualStyle.Custom
        '
        'Label_NowBackupFileSize
        '
        Me.Label_NowBackupFileSize.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_NowBackupFileSize.BackColor = System.Drawing.Color.Transparent
        Me.Label_NowBackupFileSize.Location = New System.Drawing.Point(29, 4)
        Me.Label_NowBackupFileSize.Name = "Label_NowBackupFileSize"
        Me.Label_NowBackupFileSize.Size = New System.Drawing.Size(454, 19)
        Me.Label_NowBackupFileSize.TabIndex = 79
        Me.Label_NowBackupFileSize.Text = "11MB / 15MB"
        Me.Label_NowBackupFileSize.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'Label_AB_BackedUp
        '
        Me.Label_AB_BackedUp.AutoSize = True
        Me.Label_AB_BackedUp.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_AB_BackedUp.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_AB_BackedUp.Location = New System.Drawing.Point(33, 63)
        Me.Label_AB_BackedUp.Name = "Label_AB_BackedUp"
        Me.Label_AB_BackedUp.Size = New System.Drawing.Size(70, 16)
        Me.Label_AB_BackedUp.TabIndex = 73
        Me.Label_AB_BackedUp.Text = "Backed up:"
        '
        'Label_AB_BackedUpV
        '
        Me.Label_AB_BackedUpV.AutoSize = True
        Me.Label_AB_BackedUpV.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_AB_BackedUpV.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_AB_BackedUpV.Location = New System.Drawing.Point(435, 63)
        Me.Label_AB_BackedUpV.Name = "Label_AB_BackedUpV"
        Me.Label_AB_BackedUpV.Size = New System.Drawing.Size(108, 16)
        Me.Label_AB_BackedUpV.TabIndex = 74
        Me.Label_AB_BackedUpV.Text = "1,234 files (1.5GB)"
        '
        'Label_AB_PendingV
        '
        Me.Label_AB_PendingV.AutoSize = True
        Me.Label_AB_PendingV.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_AB_PendingV.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_AB_PendingV.Location = New System.Drawing.Point(435, 83)
        Me.Label_AB_PendingV.Name = "Label_AB_PendingV"
        Me.Label_AB_PendingV.Size = New System.Drawing.Size(108, 16)
        Me.Label_AB_PendingV.TabIndex = 76
        Me.Label_AB_PendingV.Text = "2,345 files (5.1GB)"
        '
        'Label_AB_Pending
        '
        Me.Label_AB_Pending.AutoSize = True
        Me.Label_AB_Pending.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_AB_Pending.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_AB_Pending.Location = New System.Drawing.Point(33, 83)
        Me.Label_AB_Pending.Name = "Label_AB_Pending"
        Me.Label_AB_Pending.Size = New System.Drawing.Size(58, 16)
        Me.Label_AB_Pending.TabIndex = 75
        Me.Label_AB_Pending.Text = "Pending:"
        '
        'Label_SyncNowFileNameL
        '
        Me.Label_SyncNowFileNameL.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_SyncNowFileNameL.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_SyncNowFileNameL.Location = New System.Drawing.Point(30, 12)
        Me.Label_SyncNowFileNameL.Name = "Label_SyncNowFileNameL"
        Me.Label_SyncNowFileNameL.Size = New System.Drawing.Size(510, 20)
        Me.Label_SyncNowFileNameL.TabIndex = 72
        Me.Label_SyncNowFileNameL.Text = "Backup"
        '
        'Button_PauseBackup
        '
        Me.Button_PauseBackup.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_PauseBackup.BackColor = System.Drawing.SystemColors.Control
        Me.Button_PauseBackup.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_PauseBackup.FlatAppearance.BorderSize = 0
        Me.Button_PauseBackup.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_PauseBackup.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_PauseBackup.Location = New System.Drawing.Point(-158, 137)
        Me.Button_PauseBackup.Name = "Button_PauseBackup"
        Me.Button_PauseBackup.Size = New System.Drawing.Size(140, 30)
        Me.Button_PauseBackup.TabIndex = 69
        Me.Button_PauseBackup.Text = "即時同步"
        Me.Button_PauseBackup.UseVisualStyleBackColor = True
        Me.Button_PauseBackup.Visible = False
        '
        'Label_AB_PV
        '
        Me.Label_AB_PV.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_AB_PV.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_AB_PV.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_AB_PV.Location = New System.Drawing.Point(-78, 41)
        Me.Label_AB_PV.Name = "Label_AB_PV"
        Me.Label_AB_PV.Size = New System.Drawing.Size(56, 13)
        Me.Label_AB_PV.TabIndex = 21
        Me.Label_AB_PV.Text = "40 %"
        '
        'ProgressBar_AllBackup
        '
        Me.ProgressBar_AllBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ProgressBar_AllBackup_ColorStyle1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(102, Byte), Integer), CType(CType(143, Byte), Integer), CType(CType(174, Byte), Integer))
        ProgressBar_AllBackup_ColorStyle1.FillStyle = LidorSystems.IntegralUI.Style.FillStyle.Gradient
        ProgressBar_AllBackup_ColorStyle1.ProgressColor = System.Drawing.Color.FromArgb(CType(CType(163, Byte), Integer), CType(CType(211, Byte), Integer), CType(CType(250, Byte), Integer))
        ProgressBar_AllBackup_ColorStyle1.ProgressFadeColor = System.Drawing.Color.FromArgb(CType(CType(130, Byte), Integer), CType(CType(178, Byte), Integer), CType(CType(228, Byte), Integer))
        Me.ProgressBar_AllBackup.ColorStyle = ProgressBar_AllBackup_ColorStyle1
        ProgressBar_AllBackup_FormatStyle1.BorderCornerRadius = 5
        Me.ProgressBar_AllBackup.FormatStyle = ProgressBar_AllBackup_FormatStyle1
        Me.ProgressBar_AllBackup.Location = New System.Drawing.Point(29, 35)
        Me.ProgressBar_AllBackup.Name = "ProgressBar_AllBackup"
        Me.ProgressBar_AllBackup.Size = New System.Drawing.Size(0, 25)
        Me.ProgressBar_AllBackup.TabIndex = 19
        Me.ProgressBar_AllBackup.Value = 40
        Me.ProgressBar_AllBackup.VisualStyle = LidorSystems.IntegralUI.Style.VisualStyle.Custom
        '
        'TabPage_Rules
        '
        Me.TabPage_Rules.Controls.Add(Me.ListView_Rules)
        Me.TabPage_Rules.Controls.Add(Me.Button_AddFile)
        Me.TabPage_Rules.Controls.Add(Me.Button_AddFolder)
        Me.TabPage_Rules.Controls.Add(Me.Label_RulesTitle)
        Me.TabPage_Rules.Location = New System.Drawing.Point(0, 0)
        Me.TabPage_Rules.Name = "TabPage_Rules"
        Me.TabPage_Rules.Size = New System.Drawing.Size(0, 0)
        Me.TabPage_Rules.TabIndex = 0
        Me.TabPage_Rules.Text = "Backed up items"
        Me.TabPage_Rules.TextBounds = CType(resources.GetObject("TabPage_Rules.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_Rules.TextSize = New System.Drawing.SizeF(90.88248!, 16.00586!)
        '
        'ListView_Rules
        '
        Me.ListView_Rules.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        ListView_Rules_ColorStyle1.BorderColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        ListView_Rules_ColorStyle1.FixedBorderColor = System.Drawing.Color.FromArgb(CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer), CType(CType(204, Byte), Integer))
        Me.ListView_Rules.ColorStyle = ListView_Rules_ColorStyle1
        ListView_Rules_ColumnFormatStyle1.FooterFont = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        ListView_Rules_ColumnFormatStyle1.HeaderFont = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListView_Rules.ColumnFormatStyle = ListView_Rules_ColumnFormatStyle1
        ListView_Rules_Column1.ContentType = LidorSystems.IntegralUI.Lists.ColumnContentType.CheckBox
        ListView_Rules_Column1.Width = 28
        ListView_Rules_Column2.HeaderText = "Backed up rules"
        ListView_Rules_Column2.Width = 254
        ListView_Rules_Column3.HeaderText = "Backed up size"
        ListView_Rules_Column3.Width = 105
        ListView_Rules_Column4.HeaderText = "Total size"
        ListView_Rules_Column4.Width = 102
        ListView_Rules_Column5.ContentType = LidorSystems.IntegralUI.Lists.ColumnContentType.CheckBox
        ListView_Rules_Column5.Width = 24
        Me.ListView_Rules.Columns.AddRange(New Object() {ListView_Rules_Column1, ListView_Rules_Column2, ListView_Rules_Column3, ListView_Rules_Column4, ListView_Rules_Column5})
        Me.ListView_Rules.ContentPanel.BackColor = System.Drawing.Color.Transparent
        Me.ListView_Rules.ContentPanel.Location = New System.Drawing.Point(3, 3)
        Me.ListView_Rules.ContentPanel.Name = ""
        Me.ListView_Rules.ContentPanel.Size = New System.Drawing.Size(516, 175)
        Me.ListView_Rules.ContentPanel.TabIndex = 3
        Me.ListView_Rules.ContentPanel.TabStop = False
        Me.ListView_Rules.Cursor = System.Windows.Forms.Cursors.Default
        Me.ListView_Rules.Footer = False
        ListView_Rules_FormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListView_Rules.FormatStyle = ListView_Rules_FormatStyle1
        ListView_Rules_GroupFormatStyle1.HeaderFont = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListView_Rules.GroupFormatStyle = ListView_Rules_GroupFormatStyle1
        ListView_Rules_ItemFormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListView_Rules.ItemFormatStyle = ListView_Rules_ItemFormatStyle1
        Me.ListView_Rules.Location = New System.Drawing.Point(54, 87)
        Me.ListView_Rules.Name = "ListView_Rules"
        ListView_Rules_NormalColumnStyle1.HeaderColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListView_Rules_NormalColumnStyle1.HeaderFadeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListView_Rules_NormalColumnStyle1.HeaderTextColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ListView_Rules.NormalColumnStyle = ListView_Rules_NormalColumnStyle1
        ListView_Rules_SelectedColumnStyle1.HeaderColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListView_Rules_SelectedColumnStyle1.HeaderFadeColor = System.Drawing.Color.FromArgb(CType(CType(227, Byte), Integer), CType(CType(235, Byte), Integer), CType(CType(235, Byte), Integer))
        ListView_Rules_SelectedColumnStyle1.HeaderTextColor = System.Drawing.Color.FromArgb(CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer), CType(CType(51, Byte), Integer))
        Me.ListView_Rules.SelectedColumnStyle = ListView_Rules_SelectedColumnStyle1
        Me.ListView_Rules.Size = New System.Drawing.Size(522, 181)
        ListView_Rules_SubItemFormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListView_Rules.SubItemFormatStyle = ListView_Rules_SubItemFormatStyle1
        Me.ListView_Rules.TabIndex = 22
        ListView_Rules_ToolTipStyle1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ListView_Rules.ToolTipStyle = ListView_Rules_ToolTipStyle1
        '
        'Button_AddFile
        '
        Me.Button_AddFile.BackColor = System.Drawing.SystemColors.Control
        Me.Button_AddFile.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_AddFile.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_AddFile.Location = New System.Drawing.Point(259, 271)
        Me.Button_AddFile.Name = "Button_AddFile"
        Me.Button_AddFile.Size = New System.Drawing.Size(200, 26)
        Me.Button_AddFile.TabIndex = 21
        Me.Button_AddFile.Text = "Add file"
        Me.Button_AddFile.UseVisualStyleBackColor = False
        '
        'Button_AddFolder
        '
        Me.Button_AddFolder.BackColor = System.Drawing.SystemColors.Control
        Me.Button_AddFolder.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_AddFolder.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_AddFolder.Location = New System.Drawing.Point(53, 271)
        Me.Button_AddFolder.Name = "Button_AddFolder"
        Me.Button_AddFolder.Size = New System.Drawing.Size(200, 26)
        Me.Button_AddFolder.TabIndex = 20
        Me.Button_AddFolder.Text = "Add folder"
        Me.Button_AddFolder.UseVisualStyleBackColor = False
        '
        'Label_RulesTitle
        '
        Me.Label_RulesTitle.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label_RulesTitle.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_RulesTitle.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_RulesTitle.Location = New System.Drawing.Point(52, 42)
        Me.Label_RulesTitle.Name = "Label_RulesTitle"
        Me.Label_RulesTitle.Size = New System.Drawing.Size(0, 41)
        Me.Label_RulesTitle.TabIndex = 19
        Me.Label_RulesTitle.Text = "Rules you have set to back up"
        '
        'TabPage_Schedule
        '
        Me.TabPage_Schedule.Controls.Add(Me.RadioButton_ScheduleBackup)
        Me.TabPage_Schedule.Controls.Add(Me.RadioButton_ContinousBackup)
        Me.TabPage_Schedule.Controls.Add(Me.Label1)
        Me.TabPage_Schedule.Controls.Add(Me.ComboBox_To)
        Me.TabPage_Schedule.Controls.Add(Me.ComboBox_From)
        Me.TabPage_Schedule.Controls.Add(Me.Label_Shcedule_To)
        Me.TabPage_Schedule.Controls.Add(Me.Label_Shcedule_From)
        Me.TabPage_Schedule.Controls.Add(Me.ListBox_SelectDays)
        Me.TabPage_Schedule.Location = New System.Drawing.Point(2, 29)
        Me.TabPage_Schedule.Name = "TabPage_Schedule"
        Me.TabPage_Schedule.Size = New System.Drawing.Size(629, 338)
        Me.TabPage_Schedule.TabIndex = 0
        Me.TabPage_Schedule.Text = "Schedule"
        Me.TabPage_Schedule.TextBounds = CType(resources.GetObject("TabPage_Schedule.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_Schedule.TextSize = New System.Drawing.SizeF(52.46305!, 16.00586!)
        '
        'RadioButton_ScheduleBackup
        '
        Me.RadioButton_ScheduleBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_ScheduleBackup.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.RadioButton_ScheduleBackup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.RadioButton_ScheduleBackup.Location = New System.Drawing.Point(52, 72)
        Me.RadioButton_ScheduleBackup.Name = "RadioButton_ScheduleBackup"
        Me.RadioButton_ScheduleBackup.Size = New System.Drawing.Size(525, 40)
        Me.RadioButton_ScheduleBackup.TabIndex = 43
        Me.RadioButton_ScheduleBackup.Text = "Schedule backup"
        Me.RadioButton_ScheduleBackup.UseVisualStyleBackColor = True
        '
        'RadioButton_ContinousBackup
        '
        Me.RadioButton_ContinousBackup.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButton_ContinousBackup.Checked = True
        Me.RadioButton_ContinousBackup.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.RadioButton_ContinousBackup.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.RadioButton_ContinousBackup.Location = New System.Drawing.Point(52, 24)
        Me.RadioButton_ContinousBackup.Name = "RadioButton_ContinousBackup"
        Me.RadioButton_ContinousBackup.Size = New System.Drawing.Size(525, 40)
        Me.RadioButton_ContinousBackup.TabIndex = 42
        Me.RadioButton_ContinousBackup.TabStop = True
        Me.RadioButton_ContinousBackup.Text = "Continuous backup (Recommended)"
        Me.RadioButton_ContinousBackup.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label1.Location = New System.Drawing.Point(332, 221)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(231, 20)
        Me.Label1.TabIndex = 41
        Me.Label1.Text = "Hr(s)"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBox_To
        '
        Me.ComboBox_To.Font = New System.Drawing.Font("新細明體", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.ComboBox_To.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.ComboBox_To.FormattingEnabled = True
        Me.ComboBox_To.Items.AddRange(New Object() {"01", "02", "03", "04", "05", "06", "07", "08", "09", "10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24"})
        Me.ComboBox_To.Location = New System.Drawing.Point(264, 219)
        Me.ComboBox_To.Name = "ComboBox_To"
        Me.ComboBox_To.Size = New System.Drawing.Size(61, 22)
        Me.ComboBox_To.TabIndex = 40
        Me.ComboBox_To.Text = "24"
        '
        'ComboBox_From
        '
        Me.ComboBox_From.Font = New System.Drawing.Font("新細明體", 14.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.ComboBox_From.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.ComboBox_From.Items.AddRange(New Object() {"00:00", "01:00", "02:00", "03:00", "04:00", "05:00", "06:00", "07:00", "08:00", "09:00", "10:00", "11:00", "12:00", "13:00", "14:00", "15:00", "16:00", "17:00", "18:00", "19:00", "20:00", "21:00", "22:00", "23:00"})
        Me.ComboBox_From.Location = New System.Drawing.Point(264, 155)
        Me.ComboBox_From.Name = "ComboBox_From"
        Me.ComboBox_From.Size = New System.Drawing.Size(62, 22)
        Me.ComboBox_From.TabIndex = 39
        Me.ComboBox_From.Text = "00:00"
        '
        'Label_Shcedule_To
        '
        Me.Label_Shcedule_To.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Shcedule_To.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_Shcedule_To.Location = New System.Drawing.Point(263, 186)
        Me.Label_Shcedule_To.Name = "Label_Shcedule_To"
        Me.Label_Shcedule_To.Size = New System.Drawing.Size(300, 30)
        Me.Label_Shcedule_To.TabIndex = 38
        Me.Label_Shcedule_To.Text = "Hours"
        Me.Label_Shcedule_To.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label_Shcedule_From
        '
        Me.Label_Shcedule_From.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Shcedule_From.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_Shcedule_From.Location = New System.Drawing.Point(263, 122)
        Me.Label_Shcedule_From.Name = "Label_Shcedule_From"
        Me.Label_Shcedule_From.Size = New System.Drawing.Size(300, 30)
        Me.Label_Shcedule_From.TabIndex = 37
        Me.Label_Shcedule_From.Text = "From"
        Me.Label_Shcedule_From.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ListBox_SelectDays
        '
        Me.ListBox_SelectDays.CheckBoxes = True
        ListBox_SelectDays_CheckBoxStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.ListBox_SelectDays.CheckBoxStyle = ListBox_SelectDays_CheckBoxStyle1
        ListBox_SelectDays_ColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.ListBox_SelectDays.ColorStyle = ListBox_SelectDays_ColorStyle1
        Me.ListBox_SelectDays.ContentPanel.BackColor = System.Drawing.Color.Transparent
        Me.ListBox_SelectDays.ContentPanel.Location = New System.Drawing.Point(3, 3)
        Me.ListBox_SelectDays.ContentPanel.Name = ""
        Me.ListBox_SelectDays.ContentPanel.Size = New System.Drawing.Size(170, 167)
        Me.ListBox_SelectDays.ContentPanel.TabIndex = 3
        Me.ListBox_SelectDays.ContentPanel.TabStop = False
        Me.ListBox_SelectDays.Cursor = System.Windows.Forms.Cursors.Default
        ListBoxItem1.Checked = True
        ListBoxItem1.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem1.Text = "Monday"
        ListBoxItem2.Checked = True
        ListBoxItem2.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem2.Text = "Tuesday"
        ListBoxItem3.Checked = True
        ListBoxItem3.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem3.Text = "Wednesday"
        ListBoxItem4.Checked = True
        ListBoxItem4.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem4.Text = "Thursday"
        ListBoxItem5.Checked = True
        ListBoxItem5.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem5.Selected = True
        ListBoxItem5.Text = "Friday"
        ListBoxItem6.Checked = True
        ListBoxItem6.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem6.Text = "Saturday"
        ListBoxItem7.Checked = True
        ListBoxItem7.CheckState = System.Windows.Forms.CheckState.Checked
        ListBoxItem7.Text = "Sunday"
        Me.ListBox_SelectDays.Items.AddRange(New Object() {ListBoxItem1, ListBoxItem2, ListBoxItem3, ListBoxItem4, ListBoxItem5, ListBoxItem6, ListBoxItem7})
        Me.ListBox_SelectDays.Location = New System.Drawing.Point(66, 120)
        Me.ListBox_SelectDays.Name = "ListBox_SelectDays"
        Me.ListBox_SelectDays.Scrollable = False
        ListBox_SelectDays_SelectedItemStyle1.BackColor = System.Drawing.Color.Transparent
        ListBox_SelectDays_SelectedItemStyle1.BorderColor = System.Drawing.Color.Transparent
        Me.ListBox_SelectDays.SelectedItemStyle = ListBox_SelectDays_SelectedItemStyle1
        Me.ListBox_SelectDays.Size = New System.Drawing.Size(176, 173)
        Me.ListBox_SelectDays.TabIndex = 36
        '
        'LinkLabel_Help
        '
        Me.LinkLabel_Help.AutoSize = True
        Me.LinkLabel_Help.LinkColor = System.Drawing.Color.FromArgb(CType(CType(178, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(82, Byte), Integer))
        Me.LinkLabel_Help.Location = New System.Drawing.Point(28, 400)
        Me.LinkLabel_Help.Name = "LinkLabel_Help"
        Me.LinkLabel_Help.Size = New System.Drawing.Size(27, 12)
        Me.LinkLabel_Help.TabIndex = 69
        Me.LinkLabel_Help.TabStop = True
        Me.LinkLabel_Help.Text = "Help"
        Me.LinkLabel_Help.Visible = False
        '
        'Button_Cancel
        '
        Me.Button_Cancel.BackColor = System.Drawing.SystemColors.Control
        Me.Button_Cancel.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_Cancel.FlatAppearance.BorderSize = 0
        Me.Button_Cancel.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Cancel.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_Cancel.Location = New System.Drawing.Point(332, 394)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(140, 30)
        Me.Button_Cancel.TabIndex = 68
        Me.Button_Cancel.Text = "Cancel"
        Me.Button_Cancel.UseVisualStyleBackColor = True
        '
        'Button_OK
        '
        Me.Button_OK.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_OK.FlatAppearance.BorderSize = 0
        Me.Button_OK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_OK.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_OK.Location = New System.Drawing.Point(478, 394)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(140, 30)
        Me.Button_OK.TabIndex = 18
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'Label_NowSync_PV
        '
        Me.Label_NowSync_PV.ForeColor = System.Drawing.Color.FromArgb(CType(CType(44, Byte), Integer), CType(CType(158, Byte), Integer), CType(CType(203, Byte), Integer))
        Me.Label_NowSync_PV.Location = New System.Drawing.Point(551, 40)
        Me.Label_NowSync_PV.Name = "Label_NowSync_PV"
        Me.Label_NowSync_PV.Size = New System.Drawing.Size(56, 13)
        Me.Label_NowSync_PV.TabIndex = 21
        Me.Label_NowSync_PV.Text = "40 %"
        '
        'Button_SyncNow
        '
        Me.Button_SyncNow.BackColor = System.Drawing.SystemColors.Control
        Me.Button_SyncNow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_SyncNow.FlatAppearance.BorderSize = 0
        Me.Button_SyncNow.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_SyncNow.Location = New System.Drawing.Point(471, 132)
        Me.Button_SyncNow.Name = "Button_SyncNow"
        Me.Button_SyncNow.Size = New System.Drawing.Size(140, 30)
        Me.Button_SyncNow.TabIndex = 69
        Me.Button_SyncNow.Text = "即時同步"
        Me.Button_SyncNow.UseVisualStyleBackColor = True
        Me.Button_SyncNow.Visible = False
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.FileName = "OpenFileDialog1"
        '
        'BackupSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(644, 441)
        Me.Controls.Add(Me.LinkLabel_Help)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.TabControl_Backup)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "BackupSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WebStorage"
        CType(Me.TabControl_Backup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl_Backup.ResumeLayout(False)
        Me.TabPage_AdvSetting.ResumeLayout(False)
        Me.TabPage_AdvSetting.PerformLayout()
        CType(Me.CheckBox_ShowOverlayIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBox_ShowPop_BackupFinish, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBox_ShowPop_Schedule, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBox_ShowPop_NotBackup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.TrackBar_ShowPop_NotBackup, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.ListBox_FileType, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Status.ResumeLayout(False)
        Me.TabPage_Status.PerformLayout()
        CType(Me.ProgressBar_NowBackup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ProgressBar_NowBackup.ResumeLayout(False)
        CType(Me.ProgressBar_AllBackup, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Rules.ResumeLayout(False)
        CType(Me.ListView_Rules, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPage_Schedule.ResumeLayout(False)
        CType(Me.ListBox_SelectDays, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
End Namespace
