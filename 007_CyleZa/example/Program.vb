' Example caller of the mobile-app guide: creates PF and SAPI as the client does, hands them to
' the dialog and shows it; prints the dialog's answer.
Imports WeldeBex

Module Program
    <STAThread>
    Sub Main()
        Dim PF As PublicFunction = PublicFunction.GetPF(200809170900, System.Windows.Forms.Application.StartupPath)
        Dim SAPI As ServerAPI = ServerAPI.GetServerAPI(PF, False, "")
        Dim dlg As New CyleZa.GoToMoblieWizard()
        dlg.PF = PF
        dlg.SAPI = SAPI
        Console.WriteLine(dlg.ShowDialog().ToString())
    End Sub
End Module
