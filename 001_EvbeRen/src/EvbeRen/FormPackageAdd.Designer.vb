Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormPackageAdd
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormPackageAdd))
        Me.Label_Msg = New System.Windows.Forms.Label()
        Me.LinkLabel_More = New System.Windows.Forms.LinkLabel()
        Me.Button_No = New System.Windows.Forms.Button()
        Me.Button_Yes = New System.Windows.Forms.Button()
        Me.Button_OK = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label_Msg
        '
        Me.Label_Msg.BackColor = System.Drawing.Color.Transparent
        Me.Label_Msg.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Label_Msg.Location = New System.Drawing.Point(17, 15)
        Me.Label_Msg.Name = "Label_Msg"
        Me.Label_Msg.Size = New System.Drawing.Size(349, 93)
        Me.Label_Msg.TabIndex = 0
        Me.Label_Msg.Text = "Label1"
        '
        'LinkLabel_More
        '
        Me.LinkLabel_More.BackColor = System.Drawing.Color.Transparent
        Me.LinkLabel_More.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.LinkLabel_More.Location = New System.Drawing.Point(17, 117)
        Me.LinkLabel_More.Name = "LinkLabel_More"
        Me.LinkLabel_More.Size = New System.Drawing.Size(349, 23)
        Me.LinkLabel_More.TabIndex = 1
        Me.LinkLabel_More.TabStop = True
        Me.LinkLabel_More.Text = "More...."
        Me.LinkLabel_More.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Button_No
        '
        Me.Button_No.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_No.Location = New System.Drawing.Point(256, 153)
        Me.Button_No.Name = "Button_No"
        Me.Button_No.Size = New System.Drawing.Size(107, 29)
        Me.Button_No.TabIndex = 2
        Me.Button_No.Text = "NO"
        Me.Button_No.UseVisualStyleBackColor = True
        '
        'Button_Yes
        '
        Me.Button_Yes.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Yes.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Yes.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_Yes.ForeColor = System.Drawing.Color.White
        Me.Button_Yes.Location = New System.Drawing.Point(144, 153)
        Me.Button_Yes.Name = "Button_Yes"
        Me.Button_Yes.Size = New System.Drawing.Size(107, 29)
        Me.Button_Yes.TabIndex = 3
        Me.Button_Yes.Text = "YES"
        Me.Button_Yes.UseVisualStyleBackColor = False
        '
        'Button_OK
        '
        Me.Button_OK.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_OK.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_OK.Font = New System.Drawing.Font("微軟正黑體", 12.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Pixel)
        Me.Button_OK.ForeColor = System.Drawing.Color.White
        Me.Button_OK.Location = New System.Drawing.Point(257, 153)
        Me.Button_OK.Name = "Button_OK"
        Me.Button_OK.Size = New System.Drawing.Size(107, 29)
        Me.Button_OK.TabIndex = 4
        Me.Button_OK.Text = "OK"
        Me.Button_OK.UseVisualStyleBackColor = False
        '
        'FormPackageAdd
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.None
        Me.BackColor = System.Drawing.Color.White
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Stretch
        Me.ClientSize = New System.Drawing.Size(382, 197)
        Me.Controls.Add(Me.Button_OK)
        Me.Controls.Add(Me.Button_Yes)
        Me.Controls.Add(Me.Button_No)
        Me.Controls.Add(Me.LinkLabel_More)
        Me.Controls.Add(Me.Label_Msg)
        Me.DoubleBuffered = True
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormPackageAdd"
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.TopMost = True
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Label_Msg As Label
    Friend WithEvents LinkLabel_More As LinkLabel
    Friend WithEvents Button_No As Button
    Friend WithEvents Button_Yes As Button
    Friend WithEvents Button_OK As Button
End Class
End Namespace
