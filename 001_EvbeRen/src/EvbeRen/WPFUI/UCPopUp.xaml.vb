' Code-behind for one popup control. Its OK and close buttons each report three things through the
' CustomAction event, which UCPopUpHandleClass subscribes to before opening the popup: the choice
' clicked, this popup's ID, and the never-show checkbox state.
Imports System.Windows
Imports System.Windows.Media

Namespace EvbeRen.WPFUI
Public Class UCPopUp

    ''' <summary>
    ''' UCPopUpHandleClass.ShowPopup sets this ID, and both click handlers copy it into their event
    ''' args.
    ''' </summary>
    Public NowPopupID As String = ""
    Public Shadows Event CustomAction As EventHandler
    Public btBackground, btBackground_Mouseover As SolidColorBrush

    Private Sub btOK_MIn(sender As Object, e As RoutedEventArgs)
    End Sub
    Private Sub btOK_MOut(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub btClose_Click(sender As Object, e As RoutedEventArgs)
        Dim gotArgs As New WPFPopupEventArgs
        gotArgs.NeverShow = cbNeverShow.IsChecked
        gotArgs.PopupID = NowPopupID
        gotArgs.PopupOP = WPFPopupEventArgs.PopupSel.CLOSE
        RaiseEvent CustomAction(Me, gotArgs)
    End Sub

    Private Sub btOK_Click(sender As Object, e As RoutedEventArgs)
        Dim gotArgs As New WPFPopupEventArgs
        gotArgs.NeverShow = cbNeverShow.IsChecked
        gotArgs.PopupID = NowPopupID
        gotArgs.PopupOP = WPFPopupEventArgs.PopupSel.OK
        RaiseEvent CustomAction(Me, gotArgs)
    End Sub
End Class
End Namespace
