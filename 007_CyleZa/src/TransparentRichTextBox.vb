' The mobile-app guide's text box: a RichTextBox with a transparent background, so that its text
' stands on the form's background image.
Namespace TransparentRichTextBox
    Public Class TransparentRichTextBox
        Inherits RichTextBox

        Private Const WS_EX_TRANSPARENT As Integer = &H20

        Public Sub New()
            SetStyle(ControlStyles.SupportsTransparentBackColor, True)
            BackColor = Color.Transparent
        End Sub

        Protected Overrides ReadOnly Property CreateParams As CreateParams
            Get
                Dim cp As CreateParams = MyBase.CreateParams
                cp.ExStyle = cp.ExStyle Or WS_EX_TRANSPARENT
                Return cp
            End Get
        End Property
    End Class
End Namespace
