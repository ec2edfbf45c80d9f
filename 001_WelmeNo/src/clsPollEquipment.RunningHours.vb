' Decodes a polled byte buffer into 16-bit register values and turns selected bits of two of them
' into On/OFF statuses for six running-hours rows of a per-equipment XML file. The file is created
' when missing, read into a DataSet, updated row by row through WriteToXmlRunningHours together
' with the matching register value, and written back. When RunningHoursFlag is set, the saved file
' is handed to MSMQ and the flag is cleared.
Imports System.IO

Partial Public Class clsPollEquipment

    ' == Running Hours ==

    Private Sub RunningHours(ByVal values() As Byte)

        Call WriteLogFileStatus("RunningHours Start" + TranslateDateTime(System.DateTime.Now) & myLocalDataRow("EquipmentId"), "RunningHours")

        ' ds holds the file as read; dsxml receives the DataSet returned by the last update and is
        ' what gets saved.
        Dim ds As New DataSet, dsxml As New DataSet

        ' One Long per byte pair: 24 bytes give an upper bound of 11, so indices 0 to 11.
        Dim Rhvalue(CInt(values.Length / 2 - 1)) As Long

        Dim L As Integer = 0
        For i As Integer = 0 To Rhvalue.Length - 1

            Try
                ' Consecutive bytes form one register; a failed pair is logged and leaves that
                ' entry at 0.
                Rhvalue(i) = GetRegisterValue(values(L), values(L + 1))
                L += 2

            Catch ex As Exception
                Call WriteErrorLogFile(ex.ToString, "RunningHours-Making Data")
            End Try
        Next

        Try

            ' The file is keyed by EquipmentMasterId of the first row of myDataSet and created
            ' first, so ReadXml below has a file to load.
            If (File.Exists(strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml") = False) Then

                Call CreateRunningHoursXml(myDataSet)
            End If

            ds.ReadXml(strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml")

            If ds IsNot Nothing Then

                Dim strBinaryReg As String = DecimalToBinary(Rhvalue(9))
                Dim strReg As String = DecimalToBinary(Rhvalue(10))

                ' MakeString is given width 16 because Substring reaches index 15 below.
                strBinaryReg = MakeString(strBinaryReg, 16)
                strReg = MakeString(strReg, 16)

                ' Character 1 of register 10 sets row 0, paired with register 4.
                If strReg.Substring(1, 1) = "0" Then
                    WriteToXmlRunningHours(ds, myDataSet, 0, 1, "OFF", Rhvalue(4))
                Else
                    WriteToXmlRunningHours(ds, myDataSet, 0, 1, "On", Rhvalue(4))
                End If

                If strReg.Substring(0, 1) = "0" Then
                    WriteToXmlRunningHours(ds, myDataSet, 1, 2, "OFF", Rhvalue(6))
                Else
                    WriteToXmlRunningHours(ds, myDataSet, 1, 2, "On", Rhvalue(6))
                End If

                If strReg.Substring(14, 1) = "0" Then
                    WriteToXmlRunningHours(ds, myDataSet, 2, 3, "OFF", Rhvalue(0))
                Else
                    WriteToXmlRunningHours(ds, myDataSet, 2, 3, "On", Rhvalue(0))
                End If

                ' Characters 13 and 15 decide rows 3 and 4 together. Row 3 is On only for "0" and
                ' "1", row 4 only for "1" and "1". For example, "1" and "0" leave both OFF.
                If strReg.Substring(13, 1) = "0" And strReg.Substring(15, 1) = "1" Then

                    WriteToXmlRunningHours(ds, myDataSet, 3, 4, "On", Rhvalue(1))
                    WriteToXmlRunningHours(ds, myDataSet, 4, 5, "OFF", Rhvalue(2))
                ElseIf strReg.Substring(13, 1) = "0" And strReg.Substring(15, 1) = "0" Then

                    WriteToXmlRunningHours(ds, myDataSet, 3, 4, "OFF", Rhvalue(1))
                    WriteToXmlRunningHours(ds, myDataSet, 4, 5, "OFF", Rhvalue(2))
                ElseIf strReg.Substring(13, 1) = "1" And strReg.Substring(15, 1) = "0" Then

                    WriteToXmlRunningHours(ds, myDataSet, 3, 4, "OFF", Rhvalue(1))
                    WriteToXmlRunningHours(ds, myDataSet, 4, 5, "OFF", Rhvalue(2))
                ElseIf strReg.Substring(13, 1) = "1" And strReg.Substring(15, 1) = "1" Then

                    WriteToXmlRunningHours(ds, myDataSet, 3, 4, "OFF", Rhvalue(1))
                    WriteToXmlRunningHours(ds, myDataSet, 4, 5, "On", Rhvalue(2))
                End If

                If strBinaryReg.Substring(10, 1) = "0" Then
                    ' Register 9, character 10, sets row 5 with register 7. Only this call's
                    ' result is kept for writing.
                    dsxml = WriteToXmlRunningHours(ds, myDataSet, 5, 6, "OFF", Rhvalue(7))
                Else
                    dsxml = WriteToXmlRunningHours(ds, myDataSet, 5, 6, "On", Rhvalue(7))
                End If

                dsxml.WriteXml(strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml")

                ' The flag makes the file go to the queue once, until something sets it again.
                If RunningHoursFlag = True Then
                    Call MSMQ(myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RUNNINGHOURS.xml",
                              strStartupPath + "\RUNNINGHOURS\" + myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString + "_RUNNINGHOURS" + ".xml",
                              "RUNNINGHOURS", myLocalDataRow("EquipmentMasterId").ToString)
                    RunningHoursFlag = False
                End If
            End If

        Catch ex As Exception
            ' Failures are written to the status log rather than the error log.
            Call WriteLogFileStatus(ex.ToString, "RunningHours")
        Finally
            If ds IsNot Nothing Then
                ds.Dispose()
            End If

            If dsxml IsNot Nothing Then
                dsxml.Dispose()
            End If

        End Try
    End Sub
End Class
