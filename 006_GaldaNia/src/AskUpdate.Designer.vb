<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AskUpdate
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AskUpdate))
        Me.Label_Msg = New System.Windows.Forms.Label()
        Me.Button_Later = New System.Windows.Forms.Button()
        Me.Button_Download = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label_Msg
        '
        Me.Label_Msg.Location = New System.Drawing.Point(85, 14)
        Me.Label_Msg.Name = "Label_Msg"
        Me.Label_Msg.Size = New System.Drawing.Size(339, 109)
        Me.Label_Msg.TabIndex = 0
        Me.Label_Msg.Text = resources.GetString("Label_Msg.Text")
        '
        'Button_Later
        '
        Me.Button_Later.Location = New System.Drawing.Point(222, 159)
        Me.Button_Later.Name = "Button_Later"
        Me.Button_Later.Size = New System.Drawing.Size(197, 27)
        Me.Button_Later.TabIndex = 10
        Me.Button_Later.Text = "Remind me later"
        Me.Button_Later.UseVisualStyleBackColor = True
        Me.Button_Later.Visible = False
        '
        'Button_Download
        '
        Me.Button_Download.Location = New System.Drawing.Point(18, 131)
        Me.Button_Download.Name = "Button_Download"
        Me.Button_Download.Size = New System.Drawing.Size(401, 27)
        Me.Button_Download.TabIndex = 2
        Me.Button_Download.Text = "Update Now"
        Me.Button_Download.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = My.Resources.Resources.icon60
        Me.PictureBox1.Location = New System.Drawing.Point(13, 14)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(60, 60)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'AskUpdate
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 12.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(436, 166)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.Button_Download)
        Me.Controls.Add(Me.Button_Later)
        Me.Controls.Add(Me.Label_Msg)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "AskUpdate"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BRIVERIA WebStorage Version Update"
        Me.TopMost = True
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_Msg As System.Windows.Forms.Label
    Friend WithEvents Button_Later As System.Windows.Forms.Button
    Friend WithEvents Button_Download As System.Windows.Forms.Button
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
