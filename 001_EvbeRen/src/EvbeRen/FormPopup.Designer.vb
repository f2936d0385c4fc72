Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPopup
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    '為 Windows 表單設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows 表單設計工具所需的程序
    '可以使用 Windows 表單設計工具進行修改。
    '請勿使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPopup))
        Me.PictureBox_Logo = New System.Windows.Forms.PictureBox()
        Me.PictureBox_close = New System.Windows.Forms.PictureBox()
        Me.Label_Title = New System.Windows.Forms.Label()
        Me.Label_Msg = New System.Windows.Forms.Label()
        Me.CheckBox_NotSHow = New System.Windows.Forms.CheckBox()
        Me.Timer_close = New System.Windows.Forms.Timer(Me.components)
        Me.Timer_closeEf = New System.Windows.Forms.Timer(Me.components)
        CType(Me.PictureBox_Logo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PictureBox_close, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PictureBox_Logo
        '
        Me.PictureBox_Logo.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_Logo.BackgroundImage = My.Resources.Resources.bubble_logo
        Me.PictureBox_Logo.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox_Logo.Location = New System.Drawing.Point(5, 4)
        Me.PictureBox_Logo.Name = "PictureBox_Logo"
        Me.PictureBox_Logo.Size = New System.Drawing.Size(26, 24)
        Me.PictureBox_Logo.TabIndex = 0
        Me.PictureBox_Logo.TabStop = False
        '
        'PictureBox_close
        '
        Me.PictureBox_close.BackColor = System.Drawing.Color.Transparent
        Me.PictureBox_close.BackgroundImage = My.Resources.Resources.bubble_close
        Me.PictureBox_close.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.PictureBox_close.Location = New System.Drawing.Point(405, 5)
        Me.PictureBox_close.Name = "PictureBox_close"
        Me.PictureBox_close.Size = New System.Drawing.Size(16, 16)
        Me.PictureBox_close.TabIndex = 1
        Me.PictureBox_close.TabStop = False
        '
        'Label_Title
        '
        Me.Label_Title.AutoSize = True
        Me.Label_Title.BackColor = System.Drawing.Color.Transparent
        Me.Label_Title.Font = New System.Drawing.Font("新細明體", 16.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Title.ForeColor = System.Drawing.Color.White
        Me.Label_Title.Location = New System.Drawing.Point(34, 7)
        Me.Label_Title.Name = "Label_Title"
        Me.Label_Title.Size = New System.Drawing.Size(147, 17)
        Me.Label_Title.TabIndex = 2
        Me.Label_Title.Text = "BRIVERIA WebStorage"
        '
        'Label_Msg
        '
        Me.Label_Msg.BackColor = System.Drawing.Color.Transparent
        Me.Label_Msg.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.Label_Msg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(33, Byte), Integer), CType(CType(33, Byte), Integer), CType(CType(33, Byte), Integer))
        Me.Label_Msg.Location = New System.Drawing.Point(32, 32)
        Me.Label_Msg.Name = "Label_Msg"
        Me.Label_Msg.Size = New System.Drawing.Size(370, 29)
        Me.Label_Msg.TabIndex = 3
        Me.Label_Msg.Text = "我們提供......................................................................................................................................................................................."
        '
        'CheckBox_NotSHow
        '
        Me.CheckBox_NotSHow.AutoSize = True
        Me.CheckBox_NotSHow.BackColor = System.Drawing.Color.Transparent
        Me.CheckBox_NotSHow.Font = New System.Drawing.Font("新細明體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel, CType(136, Byte))
        Me.CheckBox_NotSHow.ForeColor = System.Drawing.Color.FromArgb(CType(CType(66, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(66, Byte), Integer))
        Me.CheckBox_NotSHow.Location = New System.Drawing.Point(34, 66)
        Me.CheckBox_NotSHow.Name = "CheckBox_NotSHow"
        Me.CheckBox_NotSHow.Size = New System.Drawing.Size(103, 17)
        Me.CheckBox_NotSHow.TabIndex = 4
        Me.CheckBox_NotSHow.Text = "不要................"
        Me.CheckBox_NotSHow.UseVisualStyleBackColor = False
        '
        'Timer_close
        '
        Me.Timer_close.Enabled = True
        Me.Timer_close.Interval = 10000
        '
        'Timer_closeEf
        '
        Me.Timer_closeEf.Interval = 10
        '
        'FormPopup
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackgroundImage = My.Resources.Resources.bubble_bg
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(425, 87)
        Me.ControlBox = False
        Me.Controls.Add(Me.CheckBox_NotSHow)
        Me.Controls.Add(Me.Label_Msg)
        Me.Controls.Add(Me.Label_Title)
        Me.Controls.Add(Me.PictureBox_close)
        Me.Controls.Add(Me.PictureBox_Logo)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.None
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FormPopup"
        Me.ShowInTaskbar = False
        Me.Text = "FormPopup"
        Me.TopMost = True
        CType(Me.PictureBox_Logo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PictureBox_close, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents PictureBox_Logo As PictureBox
    Friend WithEvents PictureBox_close As PictureBox
    Friend WithEvents Label_Title As Label
    Friend WithEvents Label_Msg As Label
    Friend WithEvents CheckBox_NotSHow As CheckBox
    Friend WithEvents Timer_close As Timer
    Friend WithEvents Timer_closeEf As Timer
End Class
End Namespace
