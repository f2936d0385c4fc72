' Example caller of the AskUpdate dialog: sets Lang and APP_Name as the client does before
' showing it, and prints the answer (OK: update now, Cancel: later).
Module Program
    Sub Main(args As String())
        Dim dlg As New GaldaNia.AskUpdate()
        dlg.Lang = If(args.Length > 0, args(0), "US")
        dlg.APP_Name = If(args.Length > 1, args(1), "BRIVERIA WebStorage")
        Console.WriteLine(dlg.ShowDialog().ToString())
    End Sub
End Module
