Imports System.Threading
Imports System.DirectoryServices.Protocols
Imports System.Net
Imports System.Windows.Forms
''' <summary>
''' Polls a login-request XML file and checks each pending request by binding to LDAP with the
''' request's name, password and strDomainName. It writes DONE or FAILED back through
''' UpdateUserValidationStatus1 and records the LDAP outcome through UpdateSystemDiagnosisXml.
''' </summary>
Public Class clsLogin
    ''' <summary>
    ''' Rebuilt on every pass of the loop and disposed in the Finally, so no rows carry over from
    ''' one pass to the next.
    ''' </summary>
    Private MyDataSet As System.Data.DataSet
    Private MyLDapDataTable As System.Data.DataTable
    Private strUserGroup As String
    ''' <summary>
    ''' Class-level connection and credential used by Login; Login_bak declares its own local lcon,
    ''' which hides this field.
    ''' </summary>
    Dim lcon As LdapConnection
    Dim nc As NetworkCredential
    Dim strQuery As String
    ''' <summary>
    ''' Never returns. Each pass rereads the file, checks every PENDING row, releases memory and
    ''' then waits 30 seconds, so the caller must run it on a thread it can give up.
    ''' </summary>
    Sub Login()
        While 1
            Try
                MyDataSet = New DataSet
                ' If the file is missing, the DataSet stays empty, and the table and row check
                ' below skips the whole pass.
                If IO.File.Exists(strStartupPath & "\XMLData\UserValidation.xml") = True Then
                    MyDataSet.ReadXml(strStartupPath & "\XMLData\UserValidation.xml")
                End If
                If Not MyDataSet Is Nothing AndAlso MyDataSet.Tables.Count > 0 AndAlso MyDataSet.Tables(0).Rows.Count > 0 Then

                    For intCount As Integer = 0 To MyDataSet.Tables(0).Rows.Count - 1
                        ' The per-row Try lets a bad row, such as one without the expected
                        ' columns, be logged under "Login" while the loop moves on to the next
                        ' row.
                        Try

                            ' Only rows whose status is exactly "PENDING" are checked. Once DONE
                            ' or FAILED is written back, later passes skip that request.
                            If MyDataSet.Tables(0).Rows(intCount)("LoginStatus") = "PENDING" Then
                                Try

                                    ' No server name is given, so the connection goes to the
                                    ' default domain of the machine. The two False arguments ask
                                    ' for a connection-oriented (TCP) link to a name that is not
                                    ' fully qualified.
                                    lcon = New LdapConnection(New LdapDirectoryIdentifier(CStr(Nothing), False, False))
                                    nc = New NetworkCredential(MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), strDomainName)
                                    lcon.Credential = nc
                                    lcon.AuthType = AuthType.Negotiate
                                    ' Bind throws when the credentials are rejected, so reaching
                                    ' the next line means the domain accepted the name and
                                    ' password.
                                    lcon.Bind(nc)
                                    UpdateSystemDiagnosisXml(strStepParameter2, "LDAP STATUS:SUCCESSFULL")
                                    UpdateUserValidationStatus1(strDomainName, MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), "DONE")
                                Catch ex As DirectoryServices.Protocols.LdapException
                                    UpdateSystemDiagnosisXml(strStepParameter2, "LDAP STATUS:" & ex.Message)
                                    WriteErrorLogFile(ex.Message, "Login1")
                                    UpdateUserValidationStatus1(strDomainName, MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), "FAILED")
                                    ' Continue For leaves the row here, but the Finally still
                                    ' disposes the connection before the next row starts.
                                    Continue For
                                Catch ex As Exception
                                    UpdateUserValidationStatus1(strDomainName, MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), "FAILED")
                                    WriteErrorLogFile(ex.Message, "Login2")
                                    UpdateSystemDiagnosisXml(strStepParameter2, "LDAP STATUS:" & ex.Message)
                                    Continue For
                                Finally
                                    ' Runs on success and on failure alike. The field keeps a
                                    ' reference to the disposed connection until the next PENDING
                                    ' row replaces it.
                                    If Not lcon Is Nothing Then
                                        lcon.Dispose()
                                    End If
                                End Try
                                ' Reached only on success, because both Catch blocks leave through
                                ' Continue For first.
                                If Not nc Is Nothing Then
                                    nc = Nothing
                                End If
                            End If



                        Catch ex As Exception
                            WriteErrorLogFile(ex.Message, "Login")
                        End Try
                    Next
                End If
            Catch ex As Exception
                ' Catches failures outside the row loop, such as malformed XML in ReadXml, and
                ' logs them under "Login3".
                WriteErrorLogFile(ex.Message, "Login3")
            Finally
                If MyDataSet IsNot Nothing Then
                    MyDataSet.Dispose()
                End If
                ReleaseMemory()
            End Try
            Thread.Sleep(New TimeSpan(0, 0, 30))
        End While
    End Sub
    ''' <summary>
    ''' Checks requests the same way as Login but waits one minute between passes, logs file-reading
    ''' errors separately, and uses a local connection that it disposes right after Bind and again
    ''' in the Finally.
    ''' </summary>
    Sub Login_bak()
        While 1

            Try
                Try
                    MyDataSet = New DataSet
                    If IO.File.Exists(strStartupPath & "\XMLData\UserValidation.xml") = True Then
                        MyDataSet.ReadXml(strStartupPath & "\XMLData\UserValidation.xml")
                    End If
                Catch ex As Exception
                    WriteErrorLogFile("File Reading Error-" + ex.ToString, "Login")

                End Try
                'Dataset  Validation Check
                If MyDataSet Is Nothing Or MyDataSet.Tables.Count = 0 Then
                    ' When no table was loaded, it logs, waits one minute and starts the next
                    ' pass. Continue While still runs the Finally, so the DataSet is disposed.
                    WriteErrorLogFile("ERROR IN READING LOGIN REQUEST DATSET", "Login")
                    Thread.Sleep(New TimeSpan(0, 1, 0))
                    Continue While
                End If
                For intCount As Integer = 0 To MyDataSet.Tables(0).Rows.Count - 1


                    If MyDataSet.Tables(0).Rows(intCount)("LoginStatus") = "PENDING" Then
                        Dim lcon As LdapConnection = Nothing
                        Try

                            lcon = New LdapConnection(New LdapDirectoryIdentifier(CStr(Nothing), False, False))
                            Dim nc = New NetworkCredential(MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), strDomainName)
                            lcon.Credential = nc
                            lcon.AuthType = AuthType.Negotiate
                            lcon.Bind(nc)
                            If Not (lcon Is Nothing) Then
                                lcon.Dispose()
                            End If
                            UpdateSystemDiagnosisXml(strStepParameter2, "LDAP STATUS:SUCCESSFULL")

                            UpdateUserValidationStatus1(strDomainName, MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), "DONE")
                        Catch ex As DirectoryServices.Protocols.LdapException
                            UpdateSystemDiagnosisXml(strStepParameter2, "LDAP STATUS:" & ex.Message)
                            WriteErrorLogFile(ex.Message, "Login1")
                            UpdateUserValidationStatus1(strDomainName, MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), "FAILED")

                        Catch ex As Exception
                            UpdateUserValidationStatus1(strDomainName, MyDataSet.Tables(0).Rows(intCount)("LoginName").ToString(), MyDataSet.Tables(0).Rows(intCount)("LoginPassword").ToString(), "FAILED")
                            WriteErrorLogFile(ex.Message, "Login2")
                            UpdateSystemDiagnosisXml(strStepParameter2, "LDAP STATUS:" & ex.Message)

                        Finally
                            If Not (lcon Is Nothing) Then
                                lcon.Dispose()
                            End If
                        End Try

                    End If
                Next
                ' The pause sits inside the Try, so a pass that throws before this line starts the
                ' next pass without waiting.
                Thread.Sleep(New TimeSpan(0, 1, 0))
            Catch ex As Exception
                WriteErrorLogFile(ex.Message, "Login3")
            Finally
                If Not MyDataSet Is Nothing Then
                    MyDataSet.Dispose()
                End If
                ReleaseMemory()
            End Try
        End While
    End Sub
End Class
