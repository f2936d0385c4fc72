Namespace EvbeRen
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class MsgCenterMsg
    Inherits System.Windows.Forms.Form

    'Form 覆寫 Dispose 以清除元件清單。
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim ListViewItem1 As System.Windows.Forms.ListViewItem = New System.Windows.Forms.ListViewItem(New String() {"", "", "", ""}, -1)
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(MsgCenterMsg))
        Me.ListView_Msg = New System.Windows.Forms.ListView()
        Me.ColumnUser = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnMsg = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.ColumnTime = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.Button_Copy = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'ListView_Msg
        '
        Me.ListView_Msg.Activation = System.Windows.Forms.ItemActivation.TwoClick
        Me.ListView_Msg.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.ColumnUser, Me.ColumnMsg, Me.ColumnTime})
        Me.ListView_Msg.FullRowSelect = True
        Me.ListView_Msg.HideSelection = False
        Me.ListView_Msg.Items.AddRange(New System.Windows.Forms.ListViewItem() {ListViewItem1})
        Me.ListView_Msg.LabelEdit = True
        Me.ListView_Msg.Location = New System.Drawing.Point(12, 12)
        Me.ListView_Msg.MultiSelect = False
        Me.ListView_Msg.Name = "ListView_Msg"
        Me.ListView_Msg.Size = New System.Drawing.Size(523, 381)
        Me.ListView_Msg.TabIndex = 0
        Me.ListView_Msg.UseCompatibleStateImageBehavior = False
        Me.ListView_Msg.View = System.Windows.Forms.View.Details
        '
        'ColumnUser
        '
        Me.ColumnUser.Text = "User"
        Me.ColumnUser.Width = 150
        '
        'ColumnMsg
        '
        Me.ColumnMsg.Text = "Msg"
        Me.ColumnMsg.Width = 250
        '
        'ColumnTime
        '
        Me.ColumnTime.Text = "Time"
        Me.ColumnTime.Width = 120
        '
        'Button_Copy
        '
        Me.Button_Copy.BackColor = System.Drawing.Color.FromArgb(CType(CType(35, Byte), Integer), CType(CType(80, Byte), Integer), CType(CType(173, Byte), Integer))
        Me.Button_Copy.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.Button_Copy.ForeColor = System.Drawing.Color.White
        Me.Button_Copy.Location = New System.Drawing.Point(190, 403)
        Me.Button_Copy.Name = "Button_Copy"
        Me.Button_Copy.Size = New System.Drawing.Size(173, 34)
        Me.Button_Copy.TabIndex = 2
        Me.Button_Copy.Text = "CP"
        Me.Button_Copy.UseVisualStyleBackColor = False
        '
        'MsgCenterMsg
        '
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(547, 450)
        Me.Controls.Add(Me.Button_Copy)
        Me.Controls.Add(Me.ListView_Msg)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "MsgCenterMsg"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents ListView_Msg As ListView
    Friend WithEvents ColumnMsg As ColumnHeader
    Friend WithEvents ColumnUser As ColumnHeader
    Friend WithEvents ColumnTime As ColumnHeader
    Friend WithEvents Button_Copy As Button
End Class
End Namespace
