Imports System.Runtime.InteropServices

Module Module1

    Sub Main()
        'We will fix GSP events

        If Environment.OSVersion.ToString = "Microsoft Windows CE 4.20.1081" Then

            ' SPV - Time - Event 1 (1-Time Change)
            ' Params simulate a Synch running on the desktop
            ExecEvent.AppPath = "\\.\Notifications\NamedEvents\SSTimeChange"
            ' Event 0 clears every registration held for AppPath, so the Activate below starts
            ' from one fresh registration.
            ExecEvent.Deactivate()

            ExecEvent.AppPath = "\\.\Notifications\NamedEvents\SSTimeChange"
            ExecEvent.EventID = 1
            ExecEvent.Activate()

            ' IBR - RAS - Disconnected (9)
            ExecEvent.AppPath = "connmgr.exe"
            ' This single clear removes all connmgr.exe registrations, so both Activate calls
            ' below must follow it.
            ExecEvent.Deactivate()

            ExecEvent.AppPath = "connmgr.exe"
            ExecEvent.EventID = 9
            ExecEvent.Activate()

            ' IBR - RAS - Established (1)
            ExecEvent.AppPath = "connmgr.exe"
            ' AppPath still holds the value set above, so this adds a second registration for the
            ' same application.
            ExecEvent.EventID = 1
            ExecEvent.Activate()
        Else
            ' Any other version string ends the program here with no registrations changed.
            MsgBox("This program only works with Windows Mobile 2003 (4.20.1081)", MsgBoxStyle.Critical, "Error")
        End If

    End Sub

    ''' <summary>
    ''' All state lives in shared fields, so callers set AppPath and EventID before each call, and
    ''' the values stay until reassigned.
    ''' </summary>
    Public Class ExecEvent

        ' Event Types
        Const NOTIFICATION_EVENT_NONE As Integer = 0
        Const NOTIFICATION_EVENT_TIME_CHANGE As Integer = 1

        Const NOTIFICATION_EVENT_SYNC_END As Integer = 2

        Const NOTIFICATION_EVENT_DEVICE_CHANGE As Integer = 7
        Const NOTIFICATION_EVENT_RS232_DETECTED As Integer = 9
        Const NOTIFICATION_EVENT_RESTORE_END As Integer = 10
        Const NOTIFICATION_EVENT_WAKEUP As Integer = 11
        Const NOTIFICATION_EVENT_TZ_CHANGE As Integer = 12

        <DllImport("coredll.dll", EntryPoint:="CeRunAppAtEvent")> _
        Private Shared Function CeRunAppAtEvent(ByVal AppName As String, ByVal WhichEvent As Integer) As Boolean
        End Function

        Shared bRet As Boolean
        Public Shared EventID As Decimal
        ''' <summary>
        ''' This default applies only if a call comes before AppPath is set.
        ''' </summary>
        Public Shared AppPath As String = "\windows\calc.exe"

        Public Shared Sub Activate()

            Try
                ' EventID is a Decimal and is converted with CInt; only exceptions from the call
                ' reach the Catch, and a False result is kept in bRet without a message.
                bRet = CeRunAppAtEvent(AppPath, CInt(EventID))
            Catch
                MsgBox(Err.Description())
            End Try
        End Sub

        Public Shared Sub Deactivate()
            ' InvalidEventType exception if Event <> 0 - Non-zero event type
            Try
                bRet = CeRunAppAtEvent(AppPath, NOTIFICATION_EVENT_NONE)
            Catch
                MsgBox(Err.Description())
            End Try
        End Sub


    End Class

End Module
