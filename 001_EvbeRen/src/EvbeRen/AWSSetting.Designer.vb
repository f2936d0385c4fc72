Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AWSSetting
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意:  以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim CheckBoxButtonStyle1 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim CheckBoxButtonStyle2 As LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle = New LidorSystems.IntegralUI.Controls.Style.CheckBoxButtonStyle
        Dim ControlColorStyle1 As LidorSystems.IntegralUI.Style.ControlColorStyle = New LidorSystems.IntegralUI.Style.ControlColorStyle
        Dim ControlFormatStyle1 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AWSSetting))
        Dim ControlColorStyle3 As LidorSystems.IntegralUI.Style.ControlColorStyle = New LidorSystems.IntegralUI.Style.ControlColorStyle
        Dim ControlFormatStyle3 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim TabPageColorStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim ControlFormatStyle2 As LidorSystems.IntegralUI.Style.ControlFormatStyle = New LidorSystems.IntegralUI.Style.ControlFormatStyle
        Dim BorderCornerShape2 As LidorSystems.IntegralUI.Style.BorderCornerShape = New LidorSystems.IntegralUI.Style.BorderCornerShape
        Dim TabPageColorStyle2 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim TabPageColorStyle3 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim TabPageFormatStyle1 As LidorSystems.IntegralUI.Containers.Style.TabPageFormatStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageFormatStyle
        Dim TabPageColorStyle4 As LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle = New LidorSystems.IntegralUI.Containers.Style.TabPageColorStyle
        Dim CommandButtonFormatStyle2 As LidorSystems.IntegralUI.Controls.Style.CommandButtonFormatStyle = New LidorSystems.IntegralUI.Controls.Style.CommandButtonFormatStyle
        Dim TabStripStyle1 As LidorSystems.IntegralUI.Containers.Style.TabStripStyle = New LidorSystems.IntegralUI.Containers.Style.TabStripStyle
        Dim ToolTipStyle1 As LidorSystems.IntegralUI.Controls.Style.ToolTipStyle = New LidorSystems.IntegralUI.Controls.Style.ToolTipStyle
        Me.TabControl_MySyncFolder = New LidorSystems.IntegralUI.Containers.TabControl
        Me.TabPage_Account = New LidorSystems.IntegralUI.Containers.TabPage
        Me.GroupBox_PCInfo = New System.Windows.Forms.GroupBox
        Me.LinkLabel_ChackUpdate = New System.Windows.Forms.LinkLabel
        Me.LinkLabel_GetLog = New System.Windows.Forms.LinkLabel
        Me.Label_Version = New System.Windows.Forms.Label
        Me.Label_PCName = New System.Windows.Forms.Label
        Me.GroupBox_AccountName = New System.Windows.Forms.GroupBox
        Me.Button_Restorer = New System.Windows.Forms.Button
        Me.Label_NowBackupPC = New System.Windows.Forms.Label
        Me.Button_BackupPC = New System.Windows.Forms.Button
        Me.Label_MaxBackupPC = New System.Windows.Forms.Label
        Me.LinkLabel_BuyNow = New System.Windows.Forms.LinkLabel
        Me.Button_BuyNow = New System.Windows.Forms.Button
        Me.Button_Logout = New System.Windows.Forms.Button
        Me.Label_ExpireDate = New System.Windows.Forms.Label
        Me.Label_AccountName = New System.Windows.Forms.Label
        Me.Label_TotalSpace = New System.Windows.Forms.Label
        Me.Label_UsedSpace = New System.Windows.Forms.Label
        Me.TabPage_General = New LidorSystems.IntegralUI.Containers.TabPage
        Me.GroupBox_General_SyncSetting = New System.Windows.Forms.GroupBox
        Me.CheckBox_CreateShortcut = New LidorSystems.IntegralUI.Controls.CheckBox
        Me.CheckBox_ShowOverlayIcon = New LidorSystems.IntegralUI.Controls.CheckBox
        Me.GroupBox_Language = New System.Windows.Forms.GroupBox
        Me.ComboBox_LanguageV = New System.Windows.Forms.ComboBox
        Me.Label_RebootNeed = New System.Windows.Forms.Label
        Me.ComboBox_Language = New System.Windows.Forms.ComboBox
        Me.TabPage_Network = New LidorSystems.IntegralUI.Containers.TabPage
        Me.GroupBox_SetupProxy = New System.Windows.Forms.GroupBox
        Me.RadioButton_AutoProxy = New System.Windows.Forms.RadioButton
        Me.RadioButton_ProxyDisable = New System.Windows.Forms.RadioButton
        Me.Button_ConnectionTest = New System.Windows.Forms.Button
        Me.Label_ProxyPWD = New System.Windows.Forms.Label
        Me.LinkLabel_ProxyHelp = New System.Windows.Forms.LinkLabel
        Me.Label_ProxyUID = New System.Windows.Forms.Label
        Me.RadioButton_Proxy = New System.Windows.Forms.RadioButton
        Me.Label_ProxyPort = New System.Windows.Forms.Label
        Me.TextBox_ProxyUrl = New System.Windows.Forms.TextBox
        Me.Label_ProxyUrl = New System.Windows.Forms.Label
        Me.TextBox_ProxyPort = New System.Windows.Forms.TextBox
        Me.TextBox_ProxyPWD = New System.Windows.Forms.TextBox
        Me.TextBox_ProxyUser = New System.Windows.Forms.TextBox
        Me.GroupBox_UploadSpeed = New System.Windows.Forms.GroupBox
        Me.ComboBox_SpeedLimit = New System.Windows.Forms.ComboBox
        Me.Label_SpeedLimit = New System.Windows.Forms.Label
        Me.Label_SpeedLimitKB = New System.Windows.Forms.Label
        Me.FolderBrowserDialog1 = New System.Windows.Forms.FolderBrowserDialog
        Me.LinkLabel_Help = New System.Windows.Forms.LinkLabel
        Me.Button_Cancel = New System.Windows.Forms.Button
        Me.Button_OK = New System.Windows.Forms.Button
        Me.ToolTip_Restorer = New System.Windows.Forms.ToolTip(Me.components)
        Me.ToolTip_BackupPC = New System.Windows.Forms.ToolTip(Me.components)
        CType(Me.TabControl_MySyncFolder, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabControl_MySyncFolder.SuspendLayout()
        Me.TabPage_Account.SuspendLayout()
        Me.GroupBox_PCInfo.SuspendLayout()
        Me.GroupBox_AccountName.SuspendLayout()
        Me.TabPage_General.SuspendLayout()
        Me.GroupBox_General_SyncSetting.SuspendLayout()
        CType(Me.CheckBox_CreateShortcut, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.CheckBox_ShowOverlayIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox_Language.SuspendLayout()
        Me.TabPage_Network.SuspendLayout()
        Me.GroupBox_SetupProxy.SuspendLayout()
        Me.GroupBox_UploadSpeed.SuspendLayout()
        Me.SuspendLayout()
        '
        'TabControl_MySyncFolder
        '
        Me.TabControl_MySyncFolder.Controls.Add(Me.TabPage_General)
        Me.TabControl_MySyncFolder.Cursor = System.Windows.Forms.Cursors.Default
        TabPageColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(87, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.TabControl_MySyncFolder.DisabledPageStyle = TabPageColorStyle1
        Me.TabControl_MySyncFolder.FadingSpeed = LidorSystems.IntegralUI.FadingSpeed.Normal
        BorderCornerShape2.BottomLeft = LidorSystems.IntegralUI.Style.CornerShape.Concave
        BorderCornerShape2.BottomRight = LidorSystems.IntegralUI.Style.CornerShape.Concave
        BorderCornerShape2.TopLeft = LidorSystems.IntegralUI.Style.CornerShape.Concave
        BorderCornerShape2.TopRight = LidorSystems.IntegralUI.Style.CornerShape.Concave
        ControlFormatStyle2.BorderCornerShape = BorderCornerShape2
        ControlFormatStyle2.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        ControlFormatStyle2.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.TabControl_MySyncFolder.FormatStyle = ControlFormatStyle2
        TabPageColorStyle2.TextColor = System.Drawing.Color.FromArgb(CType(CType(87, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(125, Byte), Integer))
        Me.TabControl_MySyncFolder.HoverPageStyle = TabPageColorStyle2
        Me.TabControl_MySyncFolder.Location = New System.Drawing.Point(5, 9)
        Me.TabControl_MySyncFolder.Margin = New System.Windows.Forms.Padding(0)
        Me.TabControl_MySyncFolder.Name = "TabControl_MySyncFolder"
        TabPageColorStyle3.TextColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.TabControl_MySyncFolder.NormalPageStyle = TabPageColorStyle3
        TabPageFormatStyle1.ContentSpacing = 0
        TabPageFormatStyle1.Font = New System.Drawing.Font("微軟正黑體", 11.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        TabPageFormatStyle1.Padding = New System.Windows.Forms.Padding(15, 5, 15, 5)
        Me.TabControl_MySyncFolder.PageFormatStyle = TabPageFormatStyle1
        Me.TabControl_MySyncFolder.Pages.AddRange(New Object() {Me.TabPage_General, Me.TabPage_Account, Me.TabPage_Network})
        Me.TabControl_MySyncFolder.ScrollPos = New System.Drawing.Point(0, 0)
        Me.TabControl_MySyncFolder.SelectedPage = Me.TabPage_General
        TabPageColorStyle4.BackColor = System.Drawing.Color.White
        TabPageColorStyle4.BackFadeColor = System.Drawing.Color.White
        TabPageColorStyle4.BorderColor = System.Drawing.SystemColors.ControlDarkDark
        TabPageColorStyle4.FillStyle = LidorSystems.IntegralUI.Style.FillStyle.Solid
        TabPageColorStyle4.TextColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.TabControl_MySyncFolder.SelectedPageStyle = TabPageColorStyle4
        Me.TabControl_MySyncFolder.ShowDropMarker = False
        Me.TabControl_MySyncFolder.ShowToolBar = False
        Me.TabControl_MySyncFolder.ShowToolTips = True
        Me.TabControl_MySyncFolder.Size = New System.Drawing.Size(633, 369)
        Me.TabControl_MySyncFolder.TabCornerShape = LidorSystems.IntegralUI.Containers.TabCornerShape.Square
        Me.TabControl_MySyncFolder.TabIndex = 67
        Me.TabControl_MySyncFolder.TabShape = LidorSystems.IntegralUI.Containers.TabShape.Square
        Me.TabControl_MySyncFolder.TabSpacing = 0
        Me.TabControl_MySyncFolder.TabStop = False
        CommandButtonFormatStyle2.ContentSize = New System.Drawing.Size(0, 0)
        CommandButtonFormatStyle2.Spacing = 0
        CommandButtonFormatStyle2.Visibility = LidorSystems.IntegralUI.Controls.CommandButtonVisibility.Default
        Me.TabControl_MySyncFolder.TabStripButtonFormatStyle = CommandButtonFormatStyle2
        TabStripStyle1.BackColor = System.Drawing.Color.FromArgb(CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer), CType(CType(242, Byte), Integer))
        TabStripStyle1.BackFadeColor = System.Drawing.Color.FromArgb(CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer), CType(CType(207, Byte), Integer))
        TabStripStyle1.FillStyle = LidorSystems.IntegralUI.Style.FillStyle.Solid
        TabStripStyle1.Padding = New System.Windows.Forms.Padding(0)
        Me.TabControl_MySyncFolder.TabStripStyle = TabStripStyle1
        ToolTipStyle1.BackFadeColor = System.Drawing.Color.White
        ToolTipStyle1.InitialDelay = 100
        Me.TabControl_MySyncFolder.ToolTipStyle = ToolTipStyle1
        Me.TabControl_MySyncFolder.VisualStyle = LidorSystems.IntegralUI.Style.VisualStyle.System
        '
        'TabPage_Account
        '
        Me.TabPage_Account.Controls.Add(Me.GroupBox_PCInfo)
        Me.TabPage_Account.Controls.Add(Me.GroupBox_AccountName)
        Me.TabPage_Account.Location = New System.Drawing.Point(0, 0)
        Me.TabPage_Account.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage_Account.Name = "TabPage_Account"
        Me.TabPage_Account.Size = New System.Drawing.Size(0, 0)
        Me.TabPage_Account.TabIndex = 0
        Me.TabPage_Account.Text = "Account"
        Me.TabPage_Account.TextBounds = CType(resources.GetObject("TabPage_Account.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_Account.TextSize = New System.Drawing.SizeF(47.83854!, 16.00586!)
        '
        'GroupBox_PCInfo
        '
        Me.GroupBox_PCInfo.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_PCInfo.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_PCInfo.Controls.Add(Me.LinkLabel_ChackUpdate)
        Me.GroupBox_PCInfo.Controls.Add(Me.LinkLabel_GetLog)
        Me.GroupBox_PCInfo.Controls.Add(Me.Label_Version)
        Me.GroupBox_PCInfo.Controls.Add(Me.Label_PCName)
        Me.GroupBox_PCInfo.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.GroupBox_PCInfo.Location = New System.Drawing.Point(30, 211)
        Me.GroupBox_PCInfo.Name = "GroupBox_PCInfo"
        Me.GroupBox_PCInfo.Size = New System.Drawing.Size(0, 116)
        Me.GroupBox_PCInfo.TabIndex = 55
        Me.GroupBox_PCInfo.TabStop = False
        '
        'LinkLabel_ChackUpdate
        '
        Me.LinkLabel_ChackUpdate.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_ChackUpdate.AutoSize = True
        Me.LinkLabel_ChackUpdate.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_ChackUpdate.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.LinkLabel_ChackUpdate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_ChackUpdate.LinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_ChackUpdate.Location = New System.Drawing.Point(23, 67)
        Me.LinkLabel_ChackUpdate.Name = "LinkLabel_ChackUpdate"
        Me.LinkLabel_ChackUpdate.Size = New System.Drawing.Size(92, 16)
        Me.LinkLabel_ChackUpdate.TabIndex = 3
        Me.LinkLabel_ChackUpdate.TabStop = True
        Me.LinkLabel_ChackUpdate.Text = "檢查我的版本...."
        '
        'LinkLabel_GetLog
        '
        Me.LinkLabel_GetLog.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_GetLog.AutoSize = True
        Me.LinkLabel_GetLog.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_GetLog.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.LinkLabel_GetLog.ForeColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_GetLog.LinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_GetLog.Location = New System.Drawing.Point(23, 91)
        Me.LinkLabel_GetLog.Name = "LinkLabel_GetLog"
        Me.LinkLabel_GetLog.Size = New System.Drawing.Size(53, 16)
        Me.LinkLabel_GetLog.TabIndex = 2
        Me.LinkLabel_GetLog.TabStop = True
        Me.LinkLabel_GetLog.Text = "Get Log"
        '
        'Label_Version
        '
        Me.Label_Version.AutoSize = True
        Me.Label_Version.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Version.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_Version.Location = New System.Drawing.Point(22, 44)
        Me.Label_Version.Name = "Label_Version"
        Me.Label_Version.Size = New System.Drawing.Size(168, 16)
        Me.Label_Version.TabIndex = 1
        Me.Label_Version.Text = "Version: XXXXXXXXXXXXXX"
        '
        'Label_PCName
        '
        Me.Label_PCName.AutoSize = True
        Me.Label_PCName.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_PCName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_PCName.Location = New System.Drawing.Point(22, 21)
        Me.Label_PCName.Name = "Label_PCName"
        Me.Label_PCName.Size = New System.Drawing.Size(123, 16)
        Me.Label_PCName.TabIndex = 0
        Me.Label_PCName.Text = "PC Name: XXXXXXX"
        '
        'GroupBox_AccountName
        '
        Me.GroupBox_AccountName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_AccountName.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_AccountName.Controls.Add(Me.Button_Restorer)
        Me.GroupBox_AccountName.Controls.Add(Me.Label_NowBackupPC)
        Me.GroupBox_AccountName.Controls.Add(Me.Button_BackupPC)
        Me.GroupBox_AccountName.Controls.Add(Me.Label_MaxBackupPC)
        Me.GroupBox_AccountName.Controls.Add(Me.LinkLabel_BuyNow)
        Me.GroupBox_AccountName.Controls.Add(Me.Button_BuyNow)
        Me.GroupBox_AccountName.Controls.Add(Me.Button_Logout)
        Me.GroupBox_AccountName.Controls.Add(Me.Label_ExpireDate)
        Me.GroupBox_AccountName.Controls.Add(Me.Label_AccountName)
        Me.GroupBox_AccountName.Controls.Add(Me.Label_TotalSpace)
        Me.GroupBox_AccountName.Controls.Add(Me.Label_UsedSpace)
        Me.GroupBox_AccountName.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.GroupBox_AccountName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.GroupBox_AccountName.Location = New System.Drawing.Point(29, 13)
        Me.GroupBox_AccountName.Name = "GroupBox_AccountName"
        Me.GroupBox_AccountName.Size = New System.Drawing.Size(0, 195)
        Me.GroupBox_AccountName.TabIndex = 53
        Me.GroupBox_AccountName.TabStop = False
        Me.GroupBox_AccountName.Text = "Account Name"
        '
        'Button_Restorer
        '
        Me.Button_Restorer.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Restorer.AutoEllipsis = True
        Me.Button_Restorer.BackColor = System.Drawing.SystemColors.Control
        Me.Button_Restorer.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Restorer.FlatAppearance.BorderSize = 0
        Me.Button_Restorer.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_Restorer.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_Restorer.Location = New System.Drawing.Point(-152, 96)
        Me.Button_Restorer.Name = "Button_Restorer"
        Me.Button_Restorer.Size = New System.Drawing.Size(140, 29)
        Me.Button_Restorer.TabIndex = 25
        Me.Button_Restorer.Text = "Восстановить данные из резервных копий"
        Me.Button_Restorer.UseVisualStyleBackColor = True
        Me.Button_Restorer.Visible = False
        '
        'Label_NowBackupPC
        '
        Me.Label_NowBackupPC.AutoSize = True
        Me.Label_NowBackupPC.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_NowBackupPC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_NowBackupPC.Location = New System.Drawing.Point(22, 81)
        Me.Label_NowBackupPC.Name = "Label_NowBackupPC"
        Me.Label_NowBackupPC.Size = New System.Drawing.Size(182, 16)
        Me.Label_NowBackupPC.TabIndex = 24
        Me.Label_NowBackupPC.Text = "Now backup device: XXXXXXX"
        '
        'Button_BackupPC
        '
        Me.Button_BackupPC.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_BackupPC.AutoEllipsis = True
        Me.Button_BackupPC.BackColor = System.Drawing.SystemColors.Control
        Me.Button_BackupPC.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_BackupPC.FlatAppearance.BorderSize = 0
        Me.Button_BackupPC.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_BackupPC.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_BackupPC.Location = New System.Drawing.Point(-152, 60)
        Me.Button_BackupPC.Name = "Button_BackupPC"
        Me.Button_BackupPC.Size = New System.Drawing.Size(140, 29)
        Me.Button_BackupPC.TabIndex = 23
        Me.Button_BackupPC.Text = "Current backup device"
        Me.Button_BackupPC.UseVisualStyleBackColor = True
        '
        'Label_MaxBackupPC
        '
        Me.Label_MaxBackupPC.AutoSize = True
        Me.Label_MaxBackupPC.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_MaxBackupPC.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_MaxBackupPC.Location = New System.Drawing.Point(22, 61)
        Me.Label_MaxBackupPC.Name = "Label_MaxBackupPC"
        Me.Label_MaxBackupPC.Size = New System.Drawing.Size(212, 16)
        Me.Label_MaxBackupPC.TabIndex = 22
        Me.Label_MaxBackupPC.Text = "Maximum backup device: XXXXXXX"
        '
        'LinkLabel_BuyNow
        '
        Me.LinkLabel_BuyNow.ActiveLinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_BuyNow.AutoSize = True
        Me.LinkLabel_BuyNow.DisabledLinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_BuyNow.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.LinkLabel_BuyNow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_BuyNow.LinkColor = System.Drawing.Color.FromArgb(CType(CType(211, Byte), Integer), CType(CType(109, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.LinkLabel_BuyNow.Location = New System.Drawing.Point(21, 169)
        Me.LinkLabel_BuyNow.Name = "LinkLabel_BuyNow"
        Me.LinkLabel_BuyNow.Size = New System.Drawing.Size(58, 16)
        Me.LinkLabel_BuyNow.TabIndex = 21
        Me.LinkLabel_BuyNow.TabStop = True
        Me.LinkLabel_BuyNow.Text = "Buy Now"
        '
        'Button_BuyNow
        '
        Me.Button_BuyNow.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_BuyNow.BackColor = System.Drawing.SystemColors.Control
        Me.Button_BuyNow.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_BuyNow.FlatAppearance.BorderSize = 0
        Me.Button_BuyNow.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_BuyNow.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_BuyNow.Location = New System.Drawing.Point(415, 147)
        Me.Button_BuyNow.Name = "Button_BuyNow"
        Me.Button_BuyNow.Size = New System.Drawing.Size(140, 29)
        Me.Button_BuyNow.TabIndex = 20
        Me.Button_BuyNow.Text = "Buy Now"
        Me.Button_BuyNow.UseVisualStyleBackColor = True
        Me.Button_BuyNow.Visible = False
        '
        'Button_Logout
        '
        Me.Button_Logout.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_Logout.BackColor = System.Drawing.SystemColors.Control
        Me.Button_Logout.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.Button_Logout.FlatAppearance.BorderSize = 0
        Me.Button_Logout.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_Logout.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_Logout.Location = New System.Drawing.Point(-152, 24)
        Me.Button_Logout.Name = "Button_Logout"
        Me.Button_Logout.Size = New System.Drawing.Size(140, 29)
        Me.Button_Logout.TabIndex = 19
        Me.Button_Logout.Text = "Logout"
        Me.Button_Logout.UseVisualStyleBackColor = True
        '
        'Label_ExpireDate
        '
        Me.Label_ExpireDate.AutoSize = True
        Me.Label_ExpireDate.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_ExpireDate.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_ExpireDate.Location = New System.Drawing.Point(22, 149)
        Me.Label_ExpireDate.Name = "Label_ExpireDate"
        Me.Label_ExpireDate.Size = New System.Drawing.Size(190, 16)
        Me.Label_ExpireDate.TabIndex = 2
        Me.Label_ExpireDate.Text = "Expire date: XXXXXXXXXXXXXX"
        '
        'Label_AccountName
        '
        Me.Label_AccountName.AutoSize = True
        Me.Label_AccountName.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_AccountName.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_AccountName.Location = New System.Drawing.Point(22, 29)
        Me.Label_AccountName.Name = "Label_AccountName"
        Me.Label_AccountName.Size = New System.Drawing.Size(120, 16)
        Me.Label_AccountName.TabIndex = 0
        Me.Label_AccountName.Text = "XXXXXXXXXXXXXX"
        '
        'Label_TotalSpace
        '
        Me.Label_TotalSpace.AutoSize = True
        Me.Label_TotalSpace.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_TotalSpace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_TotalSpace.Location = New System.Drawing.Point(22, 127)
        Me.Label_TotalSpace.Name = "Label_TotalSpace"
        Me.Label_TotalSpace.Size = New System.Drawing.Size(193, 16)
        Me.Label_TotalSpace.TabIndex = 1
        Me.Label_TotalSpace.Text = "Total Space: XXXXXXXXXXXXXX"
        '
        'Label_UsedSpace
        '
        Me.Label_UsedSpace.AutoSize = True
        Me.Label_UsedSpace.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_UsedSpace.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_UsedSpace.Location = New System.Drawing.Point(22, 105)
        Me.Label_UsedSpace.Name = "Label_UsedSpace"
        Me.Label_UsedSpace.Size = New System.Drawing.Size(137, 16)
        Me.Label_UsedSpace.TabIndex = 0
        Me.Label_UsedSpace.Text = "Used Space: XXXXXXX"
        '
        'TabPage_General
        '
        Me.TabPage_General.Controls.Add(Me.GroupBox_General_SyncSetting)
        Me.TabPage_General.Controls.Add(Me.GroupBox_Language)
        Me.TabPage_General.Location = New System.Drawing.Point(2, 29)
        Me.TabPage_General.Name = "TabPage_General"
        Me.TabPage_General.Size = New System.Drawing.Size(629, 338)
        Me.TabPage_General.TabIndex = 0
        Me.TabPage_General.Text = "General"
        Me.TabPage_General.TextBounds = CType(resources.GetObject("TabPage_General.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_General.TextSize = New System.Drawing.SizeF(45.05631!, 16.00586!)
        '
        'GroupBox_General_SyncSetting
        '
        Me.GroupBox_General_SyncSetting.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_General_SyncSetting.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_General_SyncSetting.Controls.Add(Me.CheckBox_CreateShortcut)
        Me.GroupBox_General_SyncSetting.Controls.Add(Me.CheckBox_ShowOverlayIcon)
        Me.GroupBox_General_SyncSetting.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.GroupBox_General_SyncSetting.Location = New System.Drawing.Point(28, 112)
        Me.GroupBox_General_SyncSetting.Name = "GroupBox_General_SyncSetting"
        Me.GroupBox_General_SyncSetting.Size = New System.Drawing.Size(629, 167)
        Me.GroupBox_General_SyncSetting.TabIndex = 57
        Me.GroupBox_General_SyncSetting.TabStop = False
        Me.GroupBox_General_SyncSetting.Text = "Sync Set..."
        '
        'CheckBox_CreateShortcut
        '
        Me.CheckBox_CreateShortcut.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckBoxButtonStyle1.ButtonSize = New System.Drawing.Size(18, 18)
        Me.CheckBox_CreateShortcut.CheckButtonStyle = CheckBoxButtonStyle1
        Me.CheckBox_CreateShortcut.Checked = True
        Me.CheckBox_CreateShortcut.CheckState = System.Windows.Forms.CheckState.Checked
        ControlColorStyle1.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.CheckBox_CreateShortcut.ColorStyle = ControlColorStyle1
        ControlFormatStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.CheckBox_CreateShortcut.FormatStyle = ControlFormatStyle1
        Me.CheckBox_CreateShortcut.Location = New System.Drawing.Point(13, 85)
        Me.CheckBox_CreateShortcut.Name = "CheckBox_CreateShortcut"
        Me.CheckBox_CreateShortcut.Size = New System.Drawing.Size(1167, 21)
        Me.CheckBox_CreateShortcut.TabIndex = 53
        Me.CheckBox_CreateShortcut.Text = "Create shortcut on my Desktop"
        Me.CheckBox_CreateShortcut.Visible = False
        '
        'CheckBox_ShowOverlayIcon
        '
        Me.CheckBox_ShowOverlayIcon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        CheckBoxButtonStyle2.ButtonSize = New System.Drawing.Size(18, 18)
        Me.CheckBox_ShowOverlayIcon.CheckButtonStyle = CheckBoxButtonStyle2
        ControlColorStyle3.TextColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.CheckBox_ShowOverlayIcon.ColorStyle = ControlColorStyle3
        ControlFormatStyle3.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(0, Byte))
        Me.CheckBox_ShowOverlayIcon.FormatStyle = ControlFormatStyle3
        Me.CheckBox_ShowOverlayIcon.Location = New System.Drawing.Point(14, 36)
        Me.CheckBox_ShowOverlayIcon.Name = "CheckBox_ShowOverlayIcon"
        Me.CheckBox_ShowOverlayIcon.Size = New System.Drawing.Size(598, 32)
        Me.CheckBox_ShowOverlayIcon.TabIndex = 51
        Me.CheckBox_ShowOverlayIcon.Text = "Show colored status dots on my files and folders"
        '
        'GroupBox_Language
        '
        Me.GroupBox_Language.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_Language.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_Language.Controls.Add(Me.ComboBox_LanguageV)
        Me.GroupBox_Language.Controls.Add(Me.Label_RebootNeed)
        Me.GroupBox_Language.Controls.Add(Me.ComboBox_Language)
        Me.GroupBox_Language.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.GroupBox_Language.Location = New System.Drawing.Point(28, 13)
        Me.GroupBox_Language.Name = "GroupBox_Language"
        Me.GroupBox_Language.Size = New System.Drawing.Size(629, 92)
        Me.GroupBox_Language.TabIndex = 56
        Me.GroupBox_Language.TabStop = False
        Me.GroupBox_Language.Text = "Lang..."
        '
        'ComboBox_LanguageV
        '
        Me.ComboBox_LanguageV.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ComboBox_LanguageV.FormattingEnabled = True
        Me.ComboBox_LanguageV.Items.AddRange(New Object() {"en-us", "fr-fr", "de-de", "it-it", "ja-jp", "ko-kr", "pt-pt", "ru-ru", "zh-cn", "es-es", "zh-tw"})
        Me.ComboBox_LanguageV.Location = New System.Drawing.Point(24, 57)
        Me.ComboBox_LanguageV.Name = "ComboBox_LanguageV"
        Me.ComboBox_LanguageV.Size = New System.Drawing.Size(121, 24)
        Me.ComboBox_LanguageV.TabIndex = 48
        Me.ComboBox_LanguageV.Text = "en-us"
        Me.ComboBox_LanguageV.Visible = False
        '
        'Label_RebootNeed
        '
        Me.Label_RebootNeed.AutoSize = True
        Me.Label_RebootNeed.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_RebootNeed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.Label_RebootNeed.Location = New System.Drawing.Point(250, 35)
        Me.Label_RebootNeed.Name = "Label_RebootNeed"
        Me.Label_RebootNeed.Size = New System.Drawing.Size(121, 16)
        Me.Label_RebootNeed.TabIndex = 49
        Me.Label_RebootNeed.Text = "(Reboot is required)"
        Me.Label_RebootNeed.Visible = False
        '
        'ComboBox_Language
        '
        Me.ComboBox_Language.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_Language.FlatStyle = System.Windows.Forms.FlatStyle.System
        Me.ComboBox_Language.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ComboBox_Language.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.ComboBox_Language.FormattingEnabled = True
        Me.ComboBox_Language.ImeMode = System.Windows.Forms.ImeMode.Close
        Me.ComboBox_Language.Items.AddRange(New Object() {"English", "French  (Français)", "German (Deutsch)", "Italian (Italiano)", "Japanese (日本語)", "Korean  (한국의)", "Portuguese (Português)", "Russian (Pусский)", "Simplify Chinese  (简体中文)", "Spanish (Español)", "Traditional Chinese (繁體中文)"})
        Me.ComboBox_Language.Location = New System.Drawing.Point(24, 32)
        Me.ComboBox_Language.Name = "ComboBox_Language"
        Me.ComboBox_Language.Size = New System.Drawing.Size(220, 24)
        Me.ComboBox_Language.TabIndex = 46
        '
        'TabPage_Network
        '
        Me.TabPage_Network.Controls.Add(Me.GroupBox_SetupProxy)
        Me.TabPage_Network.Controls.Add(Me.GroupBox_UploadSpeed)
        Me.TabPage_Network.Location = New System.Drawing.Point(0, 0)
        Me.TabPage_Network.Margin = New System.Windows.Forms.Padding(0)
        Me.TabPage_Network.Name = "TabPage_Network"
        Me.TabPage_Network.Size = New System.Drawing.Size(0, 0)
        Me.TabPage_Network.TabIndex = 0
        Me.TabPage_Network.Text = "Network"
        Me.TabPage_Network.TextBounds = CType(resources.GetObject("TabPage_Network.TextBounds"), System.Drawing.RectangleF)
        Me.TabPage_Network.TextSize = New System.Drawing.SizeF(49.46061!, 16.00586!)
        '
        'GroupBox_SetupProxy
        '
        Me.GroupBox_SetupProxy.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_SetupProxy.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_SetupProxy.Controls.Add(Me.RadioButton_AutoProxy)
        Me.GroupBox_SetupProxy.Controls.Add(Me.RadioButton_ProxyDisable)
        Me.GroupBox_SetupProxy.Controls.Add(Me.Button_ConnectionTest)
        Me.GroupBox_SetupProxy.Controls.Add(Me.Label_ProxyPWD)
        Me.GroupBox_SetupProxy.Controls.Add(Me.LinkLabel_ProxyHelp)
        Me.GroupBox_SetupProxy.Controls.Add(Me.Label_ProxyUID)
        Me.GroupBox_SetupProxy.Controls.Add(Me.RadioButton_Proxy)
        Me.GroupBox_SetupProxy.Controls.Add(Me.Label_ProxyPort)
        Me.GroupBox_SetupProxy.Controls.Add(Me.TextBox_ProxyUrl)
        Me.GroupBox_SetupProxy.Controls.Add(Me.Label_ProxyUrl)
        Me.GroupBox_SetupProxy.Controls.Add(Me.TextBox_ProxyPort)
        Me.GroupBox_SetupProxy.Controls.Add(Me.TextBox_ProxyPWD)
        Me.GroupBox_SetupProxy.Controls.Add(Me.TextBox_ProxyUser)
        Me.GroupBox_SetupProxy.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.GroupBox_SetupProxy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.GroupBox_SetupProxy.Location = New System.Drawing.Point(29, 11)
        Me.GroupBox_SetupProxy.Name = "GroupBox_SetupProxy"
        Me.GroupBox_SetupProxy.Size = New System.Drawing.Size(0, 217)
        Me.GroupBox_SetupProxy.TabIndex = 79
        Me.GroupBox_SetupProxy.TabStop = False
        Me.GroupBox_SetupProxy.Text = "Set up proxy to connect to the network"
        '
        'RadioButton_AutoProxy
        '
        Me.RadioButton_AutoProxy.AutoSize = True
        Me.RadioButton_AutoProxy.Checked = True
        Me.RadioButton_AutoProxy.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.RadioButton_AutoProxy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.RadioButton_AutoProxy.Location = New System.Drawing.Point(24, 22)
        Me.RadioButton_AutoProxy.Name = "RadioButton_AutoProxy"
        Me.RadioButton_AutoProxy.Size = New System.Drawing.Size(130, 20)
        Me.RadioButton_AutoProxy.TabIndex = 33
        Me.RadioButton_AutoProxy.TabStop = True
        Me.RadioButton_AutoProxy.Text = "使用系統proxy設定"
        Me.RadioButton_AutoProxy.UseVisualStyleBackColor = True
        '
        'RadioButton_ProxyDisable
        '
        Me.RadioButton_ProxyDisable.AutoSize = True
        Me.RadioButton_ProxyDisable.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.RadioButton_ProxyDisable.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.RadioButton_ProxyDisable.Location = New System.Drawing.Point(24, 46)
        Me.RadioButton_ProxyDisable.Name = "RadioButton_ProxyDisable"
        Me.RadioButton_ProxyDisable.Size = New System.Drawing.Size(94, 20)
        Me.RadioButton_ProxyDisable.TabIndex = 32
        Me.RadioButton_ProxyDisable.Text = "不使用proxy"
        Me.RadioButton_ProxyDisable.UseVisualStyleBackColor = True
        '
        'Button_ConnectionTest
        '
        Me.Button_ConnectionTest.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Button_ConnectionTest.BackColor = System.Drawing.SystemColors.Control
        Me.Button_ConnectionTest.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.Button_ConnectionTest.FlatAppearance.BorderSize = 0
        Me.Button_ConnectionTest.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Button_ConnectionTest.ForeColor = System.Drawing.SystemColors.WindowText
        Me.Button_ConnectionTest.Location = New System.Drawing.Point(-190, 46)
        Me.Button_ConnectionTest.Name = "Button_ConnectionTest"
        Me.Button_ConnectionTest.Size = New System.Drawing.Size(181, 30)
        Me.Button_ConnectionTest.TabIndex = 77
        Me.Button_ConnectionTest.Text = "Connection Test"
        Me.Button_ConnectionTest.UseVisualStyleBackColor = True
        '
        'Label_ProxyPWD
        '
        Me.Label_ProxyPWD.AutoSize = True
        Me.Label_ProxyPWD.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_ProxyPWD.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_ProxyPWD.Location = New System.Drawing.Point(324, 159)
        Me.Label_ProxyPWD.Name = "Label_ProxyPWD"
        Me.Label_ProxyPWD.Size = New System.Drawing.Size(61, 16)
        Me.Label_ProxyPWD.TabIndex = 38
        Me.Label_ProxyPWD.Text = "Password"
        '
        'LinkLabel_ProxyHelp
        '
        Me.LinkLabel_ProxyHelp.AutoSize = True
        Me.LinkLabel_ProxyHelp.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.LinkLabel_ProxyHelp.LinkColor = System.Drawing.Color.FromArgb(CType(CType(178, Byte), Integer), CType(CType(77, Byte), Integer), CType(CType(82, Byte), Integer))
        Me.LinkLabel_ProxyHelp.Location = New System.Drawing.Point(41, 91)
        Me.LinkLabel_ProxyHelp.Name = "LinkLabel_ProxyHelp"
        Me.LinkLabel_ProxyHelp.Size = New System.Drawing.Size(102, 16)
        Me.LinkLabel_ProxyHelp.TabIndex = 70
        Me.LinkLabel_ProxyHelp.TabStop = True
        Me.LinkLabel_ProxyHelp.Text = "How to set Proxy"
        '
        'Label_ProxyUID
        '
        Me.Label_ProxyUID.AutoSize = True
        Me.Label_ProxyUID.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_ProxyUID.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_ProxyUID.Location = New System.Drawing.Point(45, 158)
        Me.Label_ProxyUID.Name = "Label_ProxyUID"
        Me.Label_ProxyUID.Size = New System.Drawing.Size(33, 16)
        Me.Label_ProxyUID.TabIndex = 37
        Me.Label_ProxyUID.Text = "User"
        '
        'RadioButton_Proxy
        '
        Me.RadioButton_Proxy.AutoSize = True
        Me.RadioButton_Proxy.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.RadioButton_Proxy.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.RadioButton_Proxy.Location = New System.Drawing.Point(24, 70)
        Me.RadioButton_Proxy.Name = "RadioButton_Proxy"
        Me.RadioButton_Proxy.Size = New System.Drawing.Size(106, 20)
        Me.RadioButton_Proxy.TabIndex = 34
        Me.RadioButton_Proxy.Text = "手動設定proxy"
        Me.RadioButton_Proxy.UseVisualStyleBackColor = True
        '
        'Label_ProxyPort
        '
        Me.Label_ProxyPort.AutoSize = True
        Me.Label_ProxyPort.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_ProxyPort.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_ProxyPort.Location = New System.Drawing.Point(324, 110)
        Me.Label_ProxyPort.Name = "Label_ProxyPort"
        Me.Label_ProxyPort.Size = New System.Drawing.Size(31, 16)
        Me.Label_ProxyPort.TabIndex = 36
        Me.Label_ProxyPort.Text = "Port"
        '
        'TextBox_ProxyUrl
        '
        Me.TextBox_ProxyUrl.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.TextBox_ProxyUrl.Location = New System.Drawing.Point(47, 130)
        Me.TextBox_ProxyUrl.Name = "TextBox_ProxyUrl"
        Me.TextBox_ProxyUrl.Size = New System.Drawing.Size(230, 23)
        Me.TextBox_ProxyUrl.TabIndex = 28
        '
        'Label_ProxyUrl
        '
        Me.Label_ProxyUrl.AutoSize = True
        Me.Label_ProxyUrl.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_ProxyUrl.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_ProxyUrl.Location = New System.Drawing.Point(45, 109)
        Me.Label_ProxyUrl.Name = "Label_ProxyUrl"
        Me.Label_ProxyUrl.Size = New System.Drawing.Size(24, 16)
        Me.Label_ProxyUrl.TabIndex = 35
        Me.Label_ProxyUrl.Text = "Url"
        '
        'TextBox_ProxyPort
        '
        Me.TextBox_ProxyPort.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.TextBox_ProxyPort.Location = New System.Drawing.Point(326, 131)
        Me.TextBox_ProxyPort.Name = "TextBox_ProxyPort"
        Me.TextBox_ProxyPort.Size = New System.Drawing.Size(230, 23)
        Me.TextBox_ProxyPort.TabIndex = 29
        '
        'TextBox_ProxyPWD
        '
        Me.TextBox_ProxyPWD.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.TextBox_ProxyPWD.Location = New System.Drawing.Point(326, 181)
        Me.TextBox_ProxyPWD.Name = "TextBox_ProxyPWD"
        Me.TextBox_ProxyPWD.PasswordChar = Global.Microsoft.VisualBasic.ChrW(42)
        Me.TextBox_ProxyPWD.Size = New System.Drawing.Size(230, 23)
        Me.TextBox_ProxyPWD.TabIndex = 31
        '
        'TextBox_ProxyUser
        '
        Me.TextBox_ProxyUser.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.TextBox_ProxyUser.Location = New System.Drawing.Point(47, 180)
        Me.TextBox_ProxyUser.Name = "TextBox_ProxyUser"
        Me.TextBox_ProxyUser.Size = New System.Drawing.Size(230, 23)
        Me.TextBox_ProxyUser.TabIndex = 30
        '
        'GroupBox_UploadSpeed
        '
        Me.GroupBox_UploadSpeed.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox_UploadSpeed.BackColor = System.Drawing.Color.Transparent
        Me.GroupBox_UploadSpeed.Controls.Add(Me.ComboBox_SpeedLimit)
        Me.GroupBox_UploadSpeed.Controls.Add(Me.Label_SpeedLimit)
        Me.GroupBox_UploadSpeed.Controls.Add(Me.Label_SpeedLimitKB)
        Me.GroupBox_UploadSpeed.Font = New System.Drawing.Font("微軟正黑體", 15.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.GroupBox_UploadSpeed.ForeColor = System.Drawing.Color.FromArgb(CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer), CType(CType(57, Byte), Integer))
        Me.GroupBox_UploadSpeed.Location = New System.Drawing.Point(31, 234)
        Me.GroupBox_UploadSpeed.Name = "GroupBox_UploadSpeed"
        Me.GroupBox_UploadSpeed.Size = New System.Drawing.Size(0, 90)
        Me.GroupBox_UploadSpeed.TabIndex = 78
        Me.GroupBox_UploadSpeed.TabStop = False
        Me.GroupBox_UploadSpeed.Text = "Set BRIVERIA WebStorage upload speed"
        '
        'ComboBox_SpeedLimit
        '
        Me.ComboBox_SpeedLimit.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBox_SpeedLimit.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.ComboBox_SpeedLimit.FormattingEnabled = True
        Me.ComboBox_SpeedLimit.Location = New System.Drawing.Point(22, 50)
        Me.ComboBox_SpeedLimit.Name = "ComboBox_SpeedLimit"
        Me.ComboBox_SpeedLimit.Size = New System.Drawing.Size(121, 24)
        Me.ComboBox_SpeedLimit.TabIndex = 79
        '
        'Label_SpeedLimit
        '
        Me.Label_SpeedLimit.AutoSize = True
        Me.Label_SpeedLimit.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_SpeedLimit.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_SpeedLimit.Location = New System.Drawing.Point(21, 31)
        Me.Label_SpeedLimit.Name = "Label_SpeedLimit"
        Me.Label_SpeedLimit.Size = New System.Drawing.Size(53, 16)
        Me.Label_SpeedLimit.TabIndex = 78
        Me.Label_SpeedLimit.Text = "Limit to:"
        '
        'Label_SpeedLimitKB
        '
        Me.Label_SpeedLimitKB.AutoSize = True
        Me.Label_SpeedLimitKB.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_SpeedLimitKB.ForeColor = System.Drawing.Color.FromArgb(CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer), CType(CType(108, Byte), Integer))
        Me.Label_SpeedLimitKB.Location = New System.Drawing.Point(148, 54)
        Me.Label_SpeedLimitKB.Name = "Label_SpeedLimitKB"
        Me.Label_SpeedLimitKB.Size = New System.Drawing.Size(32, 16)
        Me.Label_SpeedLimitKB.TabIndex = 75
        Me.Label_SpeedLimitKB.Text = "KB/s"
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
        Me.Button_Cancel.Location = New System.Drawing.Point(332, 395)
        Me.Button_Cancel.Name = "Button_Cancel"
        Me.Button_Cancel.Size = New System.Drawing.Size(140, 29)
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
        Me.Button_OK.Location = New System.Drawing.Point(478, 395)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(140, 29)
        Me.Button_OK.TabIndex = 18
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = True
        '
        'ToolTip_Restorer
        '
        '
        'ToolTip_BackupPC
        '
        '
        'AWSSetting
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.BackColor = System.Drawing.SystemColors.Control
        Me.ClientSize = New System.Drawing.Size(644, 441)
        Me.Controls.Add(Me.LinkLabel_Help)
        Me.Controls.Add(Me.Button_Cancel)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.TabControl_MySyncFolder)
        Me.Font = New System.Drawing.Font("新細明體", 9.0!)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AWSSetting"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "WebStorage"
        CType(Me.TabControl_MySyncFolder, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabControl_MySyncFolder.ResumeLayout(False)
        Me.TabPage_Account.ResumeLayout(False)
        Me.GroupBox_PCInfo.ResumeLayout(False)
        Me.GroupBox_PCInfo.PerformLayout()
        Me.GroupBox_AccountName.ResumeLayout(False)
        Me.GroupBox_AccountName.PerformLayout()
        Me.TabPage_General.ResumeLayout(False)
        Me.GroupBox_General_SyncSetting.ResumeLayout(False)
        CType(Me.CheckBox_CreateShortcut, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.CheckBox_ShowOverlayIcon, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox_Language.ResumeLayout(False)
        Me.GroupBox_Language.PerformLayout()
        Me.TabPage_Network.ResumeLayout(False)
        Me.GroupBox_SetupProxy.ResumeLayout(False)
        Me.GroupBox_SetupProxy.PerformLayout()
        Me.GroupBox_UploadSpeed.ResumeLayout(False)
        Me.GroupBox_UploadSpeed.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TabControl_MySyncFolder As LidorSystems.IntegralUI.Containers.TabControl
    Friend WithEvents FolderBrowserDialog1 As System.Windows.Forms.FolderBrowserDialog
    Friend WithEvents TabPage_Account As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Button_OK As System.Windows.Forms.Button
    Friend WithEvents TabPage_Network As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents Label_ProxyPWD As System.Windows.Forms.Label
    Friend WithEvents Label_ProxyUID As System.Windows.Forms.Label
    Friend WithEvents Label_ProxyPort As System.Windows.Forms.Label
    Friend WithEvents Label_ProxyUrl As System.Windows.Forms.Label
    Friend WithEvents RadioButton_Proxy As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_AutoProxy As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButton_ProxyDisable As System.Windows.Forms.RadioButton
    Friend WithEvents TextBox_ProxyPWD As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ProxyUser As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ProxyPort As System.Windows.Forms.TextBox
    Friend WithEvents TextBox_ProxyUrl As System.Windows.Forms.TextBox
    Friend WithEvents Button_Cancel As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_Help As System.Windows.Forms.LinkLabel
    Friend WithEvents LinkLabel_ProxyHelp As System.Windows.Forms.LinkLabel
    Friend WithEvents Button_ConnectionTest As System.Windows.Forms.Button
    Friend WithEvents Label_SpeedLimitKB As System.Windows.Forms.Label
    Friend WithEvents Label_TotalSpace As System.Windows.Forms.Label
    Friend WithEvents Label_UsedSpace As System.Windows.Forms.Label
    Friend WithEvents GroupBox_AccountName As System.Windows.Forms.GroupBox
    Friend WithEvents Button_Logout As System.Windows.Forms.Button
    Friend WithEvents Label_AccountName As System.Windows.Forms.Label
    Friend WithEvents GroupBox_PCInfo As System.Windows.Forms.GroupBox
    Friend WithEvents Label_Version As System.Windows.Forms.Label
    Friend WithEvents Label_PCName As System.Windows.Forms.Label
    Friend WithEvents Label_ExpireDate As System.Windows.Forms.Label
    Friend WithEvents LinkLabel_GetLog As System.Windows.Forms.LinkLabel
    Friend WithEvents GroupBox_SetupProxy As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox_UploadSpeed As System.Windows.Forms.GroupBox
    Friend WithEvents Button_BuyNow As System.Windows.Forms.Button
    Friend WithEvents LinkLabel_ChackUpdate As System.Windows.Forms.LinkLabel
    Friend WithEvents Label_SpeedLimit As System.Windows.Forms.Label
    Friend WithEvents ComboBox_SpeedLimit As System.Windows.Forms.ComboBox
    Friend WithEvents LinkLabel_BuyNow As System.Windows.Forms.LinkLabel
    Friend WithEvents TabPage_General As LidorSystems.IntegralUI.Containers.TabPage
    Friend WithEvents GroupBox_General_SyncSetting As System.Windows.Forms.GroupBox
    Friend WithEvents CheckBox_CreateShortcut As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents CheckBox_ShowOverlayIcon As LidorSystems.IntegralUI.Controls.CheckBox
    Friend WithEvents GroupBox_Language As System.Windows.Forms.GroupBox
    Friend WithEvents ComboBox_LanguageV As System.Windows.Forms.ComboBox
    Friend WithEvents Label_RebootNeed As System.Windows.Forms.Label
    Friend WithEvents ComboBox_Language As System.Windows.Forms.ComboBox
    Friend WithEvents Button_BackupPC As System.Windows.Forms.Button
    Friend WithEvents Label_MaxBackupPC As System.Windows.Forms.Label
    Friend WithEvents Label_NowBackupPC As System.Windows.Forms.Label
    Friend WithEvents Button_Restorer As System.Windows.Forms.Button
    Friend WithEvents ToolTip_Restorer As System.Windows.Forms.ToolTip
    Friend WithEvents ToolTip_BackupPC As System.Windows.Forms.ToolTip
End Class
End Namespace
