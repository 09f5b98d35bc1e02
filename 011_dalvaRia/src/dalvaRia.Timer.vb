' Runs the service's periodic mail cycle, and stops the service when a cycle cannot continue. On
' each Timer1 tick where no cycle is already running, the handler either ends the service because
' of a flagged critical error, or checks the debug log's size and then calls Process_Email. In
' multi-mailbox mode it calls Process_Email once per row from Get_MailAccounts; otherwise it calls
' it once with the current settings. Each account row overwrites the class fields that hold the
' settings before they are passed on. Shutdown asks the service controller to stop this service
' and, if that fails, re-enables the timer so a later tick can retry.
Imports AlreRen.belroLor.Library

Partial Public Class dalvaRia
    Inherits System.ServiceProcess.ServiceBase

    Private Sub Timer1_Elapsed(ByVal sender As Object, _
                               ByVal e As System.Timers.ElapsedEventArgs) _
                               Handles Timer1.Elapsed

        Dim i As Integer

        ' The culture is applied on every tick, including ticks that the guard below skips.
        ChangeCulture(strCulture)

        Try

            ' blnProcessing is a re-entrancy guard, so a tick that arrives while a cycle is still
            ' running does nothing. It is cleared only when a cycle finishes normally or Shutdown
            ' fails. After a successful stop request it stays True, and later ticks skip the body.
            If blnProcessing = False Then

                blnProcessing = True

                ' This path exits with blnProcessing still True. If Shutdown fails, its handler
                ' clears the flag, so the next tick reaches this check again and retries.
                If blnCriticalError Then
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> The service will shutdown as a result of the following error / condition:")
                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & strCriticalError)

                    Shutdown()
                    Exit Sub
                End If

                ' The queue ID is reset before either branch, so single-mailbox mode always passes
                ' queue ID 0 and each multi-mailbox row starts from 0.
                intMailboxQueueID = 0
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Checking size of log file")
                Logging.Check_LogFile(strDebugLogFileName, intMaxFileSize)
                Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About to start processing")

                ' Only the value 1 enables per-account processing; any other value uses the single
                ' set of fields as they stand.
                If intMultiMailbox = 1 Then
                    i = 0

                    Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Multiple Account Processing Enabled")

                    objMailAccountsDataSet.Clear()
                    objMailAccountsDataSet = Get_MailAccounts()


                    ' With no rows the upper bound is -1 and no account is processed. After the
                    ' loop, the fields keep the last row's values.
                    For i = 0 To (objMailAccountsDataSet.Tables(0).Rows.Count - 1)
                        ' Each column is read the same way: a DBNull becomes an empty string, 0 or
                        ' False, so Process_Email never receives DBNull.
                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailServer")) = False Then
                            strMailServer = objMailAccountsDataSet.Tables(0).Rows(i)("MailServer")
                        Else
                            strMailServer = ""
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailServerTimeout")) = False Then
                            intMailServerTimeout = objMailAccountsDataSet.Tables(0).Rows(i)("MailServerTimeout")
                        Else
                            intMailServerTimeout = 0
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailboxProfile")) = False Then
                            strMailServerProfile = objMailAccountsDataSet.Tables(0).Rows(i)("MailboxProfile")
                        Else
                            strMailServerProfile = ""
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailboxPassword")) = False Then
                            strMailServerPassword = objMailAccountsDataSet.Tables(0).Rows(i)("MailboxPassword")
                        Else
                            strMailServerPassword = ""
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailboxPort")) = False Then
                            intMailServerPort = objMailAccountsDataSet.Tables(0).Rows(i)("MailboxPort")
                        Else
                            intMailServerPort = 0
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailboxSSL")) = False Then
                            blnMailServerSSL = objMailAccountsDataSet.Tables(0).Rows(i)("MailboxSSL")
                        Else
                            blnMailServerSSL = False
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailboxAuthMode")) = False Then
                            intMailAuthMode = objMailAccountsDataSet.Tables(0).Rows(i)("MailboxAuthMode")
                        Else
                            intMailAuthMode = 0
                        End If

                        If IsDBNull(objMailAccountsDataSet.Tables(0).Rows(i)("MailboxQueueID")) = False Then
                            intMailboxQueueID = objMailAccountsDataSet.Tables(0).Rows(i)("MailboxQueueID")

                            ' Zero and negative IDs both become 0, so a stored -3 is passed as 0,
                            ' the same value used when the column is null.
                            If intMailboxQueueID < 1 Then
                                intMailboxQueueID = 0
                            End If

                        Else
                            intMailboxQueueID = 0
                        End If

                        Logging.WriteToLogFile(strDebugLogFileName, Now & ">> About to process mail for Mail Profile: " & strMailServerProfile)

                        Process_Email(intMailProtocol, strMailServer, strMailServerProfile, strMailServerPassword, intMailServerTimeout, intMailAuthMode, intMailServerPort, _
                                      blnMailServerSSL, intMailboxQueueID, strTempFolder, strErrorEmail)


                    Next
                Else
                    Process_Email(intMailProtocol, strMailServer, strMailServerProfile, strMailServerPassword, intMailServerTimeout, intMailAuthMode, intMailServerPort, _
                                  blnMailServerSSL, intMailboxQueueID, strTempFolder, strErrorEmail)

                End If


                blnProcessing = False
            End If

        Catch ex As Exception
            ' The timer is stopped before shutting down so no further tick starts while the stop
            ' request is made.
            Timer1.Enabled = False
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service Stopping - Unhandled Critical Error")
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & vbCrLf & ex.StackTrace)
            Shutdown()
        End Try

    End Sub


    Public Sub Shutdown()

        ' Any failure to find or stop the service is logged and the next tick is allowed to run.
        Try

            Dim i As Integer
            Dim objService As ServiceProcess.ServiceController()

            'get a list of all services
            objService = ServiceProcess.ServiceController.GetServices


            ' The bound is Length - 1, so an empty service list gives no iterations.
            For i = 0 To -1 + objService.Length
                'look for this one
                If objService(i).ServiceName.ToUpper = Me.ServiceName.ToUpper Then

                    objService(i).Stop()

                End If
            Next

            objService = Nothing


        Catch ex As Exception
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> Service could not be stopped")
            Logging.WriteToLogFile(strDebugLogFileName, Now & ">> " & ex.Source & " - " & ex.Message & vbCrLf & ex.StackTrace)
            blnProcessing = False
            Timer1.Enabled = True
        End Try

    End Sub

End Class
