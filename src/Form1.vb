' Runs a fixed chain of sixteen SQL Server stored procedures on a timer, and exits the application
' with an email notice when any of them fails or when no NOTEPAD process is running. Timer1 counts
' ticks in secs and starts the chain when the count reaches 10. Each ExecStoredProcN runs one
' procedure on the shared sql_connection, closes it, then calls step N+1, so the steps nest and
' run in a fixed order. A failure is caught by the step that raised it, which stores the message
' in ErrorMessage, mails it through setEmailSend and calls Application.Exit. Closing the form
' relaunches an executable when ErrorMessage is set and kills every NOTEPAD process, while Timer2
' ends the application once no NOTEPAD process remains.
Imports System.Data.SqlClient
Imports DeleteDups.Module1
Imports System.Diagnostics

Public Class Form1
    Dim SQLStr As String
    ''' <summary>
    ''' Built when the form is constructed, from the ConnString entry in the application config. If
    ''' that entry is absent, the lookup returns Nothing and construction fails with a
    ''' NullReferenceException. This single instance is shared by every step, so each step must
    ''' close it before the next step opens it.
    ''' </summary>
    Dim sql_connection As New SqlConnection(ConfigurationManager.ConnectionStrings("ConnString").ConnectionString)
    ''' <summary>
    ''' Holds the number of the step being run, 1 to 16. Each step resets it to 0 only after every
    ''' later step has returned. Because step 1 resets it last, a full successful run ends with 0.
    ''' </summary>
    Dim errorvalue As Integer
    Dim ConnString As String
    Dim a As String
    Dim b As String
    Dim mins = 0
    ''' <summary>
    ''' Declared without a type, so it holds an Object. It counts Timer1 ticks from 0 up to 60,
    ''' wraps back to 0, and is shown in Label1.
    ''' </summary>
    Dim secs = 0
    Dim ErrorMessage As String
    Dim sFilesource As String
    Dim sName As String


    ''' <summary>
    ''' secs starts at 0 and is tested before it is incremented, so the chain runs on the 11th tick
    ''' and then once every 61 ticks. This handler does not return until the whole chain has
    ''' finished or a step has failed.
    ''' </summary>
    Private Sub Timer1_Tick(sender As Object, e As EventArgs) Handles Timer1.Tick
        If secs = 10 Then
            ExecStoredProc()
        End If

        ' 60 is still reached before the wrap, so one cycle covers 61 values, for example 59 → 60
        ' → 0.
        If Not secs = 60 Then
            secs += 1
        Else
            secs = 0
        End If
        Label1.Text = secs
    End Sub

    ''' <summary>
    ''' Wraps the chain in its own Try. Every step already catches its own exceptions, so this catch
    ''' only sees what escapes those handlers.
    ''' </summary>
    Sub testrun()
        Try
            ExecStoredProc()
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub


    ''' <summary>
    ''' First step of the chain. Because it calls step 2 before resetting errorvalue, its Try also
    ''' encloses every later step, though each later step handles its own exceptions first.
    ''' </summary>
    Sub ExecStoredProc()
        Try
            errorvalue = 1
            ' A new command is created for each step but is bound to the one shared connection.
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_delete_duplicates"
            End With
            sql_connection.Open()
            ' A CommandTimeout of 0 makes ExecuteNonQuery wait without limit, instead of the
            ' ADO.NET default of 30 seconds, so a long-running procedure is never cut off.
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            ' The connection must be closed before the next step is called, because
            ' SqlConnection.Open on an already open connection throws InvalidOperationException.
            sql_connection.Close()
            ' Calling step 2 from here, and not from the timer, is what orders the chain: step N+1
            ' starts only after step N's procedure has returned.
            Call ExecStoredProc2()
            ' Reached only after steps 2 through 16 have all returned.
            errorvalue = 0
        Catch ex As Exception
            ' FormClosing checks this value to decide whether to relaunch the executable.
            ErrorMessage = ex.Message
            ' sFilesource and sName are never assigned in this class, so they reach setEmailSend
            ' as Nothing. Its <> "" test treats Nothing as empty, so no attachment is added.
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            ' Application.Exit raises FormClosing. Since ErrorMessage is now set, the form then
            ' relaunches the executable.
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc2()
        Try
            errorvalue = 2
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_delete_duplicates2"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc3()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc3()
        Try
            errorvalue = 3
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_delete_duplicates3"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc4()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc4()
        Try
            errorvalue = 4
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_delete_duplicates4"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc5()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc5()
        Try
            errorvalue = 5
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sg_reserve_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            ' Step 5 hands off to ExecStoredProc6, which runs sp_delete_duplicates5. From here on,
            ' the method numbers and the procedure numbers no longer match.
            Call ExecStoredProc6()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc6()
        Try
            errorvalue = 6
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sp_delete_duplicates5"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc7()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc7()
        Try
            errorvalue = 7
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "product_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc8()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc8()
        Try
            errorvalue = 8
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "podata_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc9()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc9()
        Try
            errorvalue = 9
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "epod_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc10()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc10()
        Try
            errorvalue = 10
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "rewards_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc11()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc11()
        Try
            errorvalue = 11
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "shipment_relay_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc12()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc12()
        Try
            errorvalue = 12
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "uat_shipment_relay_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            ' errorvalue becomes 13 inside the next step and returns to 0 here only once steps 13
            ' to 16 have all completed.
            Call ExecStoredProc13()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc13()
        Try
            errorvalue = 13
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "driverstatus_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc14()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc14()
        Try
            errorvalue = 14
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "metric_report_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            Call ExecStoredProc15()
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc15()
        Try
            errorvalue = 15
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "liquidity_deletedups"

            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            ' Last hand-off; step 16 ends the chain.
            Call ExecStoredProc16()

            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Sub ExecStoredProc16()
        Try
            errorvalue = 16
            Dim sqlComm As New SqlCommand()
            With sqlComm
                .Connection = sql_connection
                .CommandType = CommandType.StoredProcedure
                .CommandText = "sg_liquidity_deletedups"
            End With
            sql_connection.Open()
            sqlComm.CommandTimeout = 0
            sqlComm.ExecuteNonQuery()
            sql_connection.Close()
            ' There is no further Call here, so this is where the nested chain starts unwinding
            ' back to step 1.
            errorvalue = 0
        Catch ex As Exception
            ErrorMessage = ex.Message
            setEmailSend("Error Notification(Delete Duplicates)", "An error has occurred at " & Now & " upon " & ErrorMessage & " Restarting application.", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
            Application.Exit()
        End Try
    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Both timers start together. Timer2 will end the application on its first tick if no
        ' NOTEPAD process is running by then.
        Timer1.Start()
        Timer2.Start()

        Dim outlook = Process.GetProcessesByName("outlook")
        ' Creating the Outlook application object starts Outlook if it is not running. For that
        ' reason the restart notice is only sent when Outlook is already up.
        If outlook.Count > 0 Then
            ' Sent from Load only, so every launch of the program, including a relaunch after a
            ' failed step, produces one notice when the check above passes.
            setEmailSend("Application Restart(Delete Duplicates)", "Application for removing duplicates has restarted at " & Now & ".", "ops.alerts@example.com;support.team@example.com", "", sFilesource, sName)
        End If
    End Sub

    Private Sub Form1_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        Dim notepadList() As Process
        Dim targetProc As Process

        ' In Visual Basic, Nothing compares equal to "", so a run in which no step failed skips
        ' the relaunch.
        If ErrorMessage <> "" Then
            ' Starts a new process from a fixed path with no arguments, before this one finishes
            ' closing.
            Process.Start("C:\Users\appuser\Desktop\Stuffs\old\DeleteDups.exe", "")
        End If

        ' GetProcessesByName returns every NOTEPAD process on the local machine, so closing this
        ' form ends all of them, not only ones it started. Close then releases each Process
        ' handle.
        notepadList = Process.GetProcessesByName("NOTEPAD")
        For Each targetProc In notepadList
            targetProc.Kill()
            targetProc.Close()
        Next
    End Sub

    ''' <summary>
    ''' Keeps the application alive only while at least one NOTEPAD process exists.
    ''' </summary>
    Private Sub Timer2_Tick(sender As Object, e As EventArgs) Handles Timer2.Tick
        Dim notepad = Process.GetProcessesByName("NOTEPAD")

        ' The empty branch means one or more NOTEPAD processes leave the application running.
        If notepad.Count > 0 Then

        Else
            ' Exiting here also passes through FormClosing. Because ErrorMessage is still empty
            ' unless a step failed, no relaunch follows.
            Application.Exit()

        End If
    End Sub
End Class
