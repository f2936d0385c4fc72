Namespace EvbeRen
Partial Class LoginForm
    Inherits System.Windows.Forms.Form


End Class
End Namespace
