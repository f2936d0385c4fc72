Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MsgCenter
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

    '為 Windows Form 設計工具的必要項
    Private components As System.ComponentModel.IContainer

    '注意: 以下為 Windows Form 設計工具所需的程序
    '可以使用 Windows Form 設計工具進行修改。
    '請不要使用程式碼編輯器進行修改。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MsgCenter))
        Me.ListView_Msg = New System.Windows.Forms.ListView()
        Me.ColumnType = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnMsg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button_Reflash = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListView_Msg
        '
        Me.ListView_Msg.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnType, Me.ColumnMsg})
        Me.ListView_Msg.FullRowSelect = True
        Me.ListView_Msg.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.ListView_Msg.HideSelection = False
        Me.ListView_Msg.Location = New System.Drawing.Point(12, 12)
        Me.ListView_Msg.MultiSelect = False
        Me.ListView_Msg.Name = "ListView_Msg"
        Me.ListView_Msg.Size = New System.Drawing.Size(523, 380)
        Me.ListView_Msg.TabIndex = 0
        Me.ListView_Msg.UseCompatibleStateImageBehavior = False
        Me.ListView_Msg.View = System.Windows.Forms.View.Details
        '
        'ColumnType
        '
        Me.ColumnType.Text = ""
        Me.ColumnType.Width = 0
        '
        'ColumnMsg
        '
        Me.ColumnMsg.Text = ""
        Me.ColumnMsg.Width = 1000
        '
        'Button_Reflash
        '
        Me.Button_Reflash.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Reflash.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Reflash.ForeColor = System.Drawing.Color.White
        Me.Button_Reflash.Location = New System.Drawing.Point(190, 403)
        Me.Button_Reflash.Name = "Button_Reflash"
        Me.Button_Reflash.Size = New System.Drawing.Size(173, 35)
        Me.Button_Reflash.TabIndex = 1
        Me.Button_Reflash.Text = "RF"
        Me.Button_Reflash.UseVisualStyleBackColor = False
        '
        'MsgCenter
        '
        Me.BackgroundImage = My.Resources.Resources.bg_login
        Me.ClientSize = New System.Drawing.Size(544, 448)
        Me.Controls.Add(Me.Button_Reflash)
        Me.Controls.Add(Me.ListView_Msg)
        Me.ForeColor = System.Drawing.SystemColors.ControlText
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MsgCenter"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents ListView_Msg As System.Windows.Forms.ListView
    Friend WithEvents ColumnType As System.Windows.Forms.ColumnHeader
    Friend WithEvents ColumnMsg As System.Windows.Forms.ColumnHeader
    Friend WithEvents Button_Reflash As System.Windows.Forms.Button
End Class
End Namespace
