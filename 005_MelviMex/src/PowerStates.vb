Imports System.Management


Public Class PowerStates

    ' Create delegate
    Public Delegate Sub PowerStateHender(ByVal stateResume As String)
    Public Event PowerStateEvent As PowerStateHender

    'Create watcher for power state
    Private managementEventWatcher As ManagementEventWatcher

    'Create dictionary for power state value
    Private powerValues As Dictionary(Of String, String)


    ' Init object
    Public Sub New()
        'Init dictionary power state
        powerValues = New Dictionary(Of String, String)
        ' Keys are event codes as text because the lookup compares against the EventType value's
        ' ToString, so 4 becomes "Entering Suspend".
        powerValues.Add("4", "Entering Suspend")
        powerValues.Add("7", "Resume from Suspend")
        powerValues.Add("10", "Power Status Change")
        powerValues.Add("11", "OEM Event")
        powerValues.Add("18", "Resume Automatic")

        ' Init start watcher power state
        InitPowerEvents()
    End Sub

    'Stop watcher
    Public Sub StopWatcher()
        ' New already starts the watcher, so this is the only shown way to end delivery.
        managementEventWatcher.Stop()
    End Sub


    ' Event when watcher fire event
    Private Sub PowerEventArrive(ByVal sender As Object, ByVal e As EventArrivedEventArgs)
        Dim data As PropertyData
        Dim output As String

        For Each data In e.NewEvent.Properties

            output = ""

            ' get all value and change for string
            Try
                If data Is Nothing Or data.Value Is Nothing Then
                End If

                ' Only the EventType property is looked up; other values and codes without
                ' a name in the dictionary pass through as their own text.
                If data.Name = "EventType" AndAlso powerValues.ContainsKey(data.Value.ToString()) Then
                    output = powerValues(data.Value.ToString())
                Else
                    output = data.Value.ToString
                End If

                If Not String.IsNullOrEmpty(output) Then

                    ' Only suspend and automatic resume reach listeners; other power changes are
                    ' read but dropped.
                    If output = "Entering Suspend" Or output = "Resume Automatic" Then
                        RaiseEvent PowerStateEvent(output)
                    End If


                End If

            Catch ex As Exception
                Dim message = ex
            End Try
        Next
    End Sub


    ' start watcher
    Public Sub InitPowerEvents()
        Dim query As New WqlEventQuery()
        Dim scope As New ManagementScope("root\CIMV2")

        ' class for power state
        query.EventClassName = "Win32_PowerManagementEvent"

        ' Init watcher
        managementEventWatcher = New ManagementEventWatcher(scope, query)
        ' The handler is attached before Start so the first event is not lost; it runs on the
        ' watcher's thread, not the caller's.
        AddHandler managementEventWatcher.EventArrived, AddressOf PowerEventArrive
        managementEventWatcher.Start()
    End Sub

End Class
