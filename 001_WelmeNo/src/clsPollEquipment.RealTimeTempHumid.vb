' Copies polled channel readings into a realtime dataset and saves that dataset as an XML file,
' and also handles an exception callback. For each channel pair, RealTimeTempHumid keeps a row's
' previous and latest encrypted values, logs any per-row failure, and then writes the file. It
' uses the shared myLocalDataRow and strStartupPath.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO.Ports
Imports System.Xml
Imports System.Math
Partial Public Class clsPollEquipment

#Region "General Functions(Non-Command Related)"
    Private Sub RealTimeTempHumid(ByVal xmlDataset As DataSet, mydataset As DataSet, data As Int64(), k As Integer)
        Dim i, Counter, y As Integer
        Counter = 1
        y = 0
        Try
            Call WriteLogFileStatus("RealTimeTempHumid Start " & TranslateDateTime(DateTime.Now) & " " & myLocalDataRow("EquipmentId") & " " & myLocalDataRow("ActiveChannel"), "RealTimeTempHumid")
            ' The loop runs ActiveChannel / 2 times. For example, with ActiveChannel = 6, i is 0,
            ' 1 and 2 and the rows used are 1, 3 and 5.
            For i = 0 To (myLocalDataRow("ActiveChannel") / 2) - 1
                Try
                    xmlDataset.Tables(0).Rows(Counter)("EquipmentMasterId") = mydataset.Tables(0).Rows(Counter)("EquipmentMasterId")
                    xmlDataset.Tables(0).Rows(Counter)("EquipmentMasterParameterId") = mydataset.Tables(0).Rows(Counter)("EquipmentMasterParameterId")
                    ' When the value changes, the previous last value moves into
                    ' ParameterOldValue. The new value is scaled by ParameterResolution and then
                    ' encrypted.
                    If xmlDataset.Tables(0).Rows(Counter)("ParameterLastValue") <> clsCryptography.Encrypt(data(i)) Then
                        xmlDataset.Tables(0).Rows(Counter)("ParameterOldValue") = xmlDataset.Tables(0).Rows(Counter)("ParameterLastValue")
                        xmlDataset.Tables(0).Rows(Counter)("ParameterLastValue") = clsCryptography.Encrypt(DisplayChannelValue(data(i), mydataset.Tables(0).Rows(Counter)("ParameterResolution")))
                    Else
                        ' When the value is unchanged, ParameterOldValue is set equal to the last
                        ' value.
                        If xmlDataset.Tables(0).Rows(Counter)("ParameterOldValue") <> xmlDataset.Tables(0).Rows(Counter)("ParameterLastValue") Then
                            xmlDataset.Tables(0).Rows(Counter)("ParameterOldValue") = xmlDataset.Tables(0).Rows(Counter)("ParameterLastValue")
                        End If
                    End If
                Catch ex As Exception
                    ' A failed row is logged and the loop goes on to the next one.
                    WriteErrorLogFile(ex.ToString(), "RealTimeTempHumid-Loop(Temp)")
                End Try
                ' Only every second row is updated, starting at row 1.
                Counter = Counter + 2
            Next
            ' The file is named after row 0's EquipmentMasterId and is written even when some rows
            ' failed.
            xmlDataset.WriteXml(strStartupPath + "\REALTIME\" + mydataset.Tables(0).Rows(0)("EquipmentMasterId").ToString() + "_RealTime" + ".xml")
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString(), "RealTimeTempHumid")
        End Try
    End Sub

#End Region

    Private Sub MBmaster_OnException(ByVal id As UShort, ByVal unit As Byte, ByVal [function] As Byte, ByVal exception As Byte)
        Dim err As [String] = [String].Empty
        ' Function code 6 with unit 7 sets intDeleteDataLogStatus to 2.
        If [function] = 6 Then
            If unit = 7 Then
                intDeleteDataLogStatus = 2
            End If
        ElseIf [function] = 3 Then
            If err = "Connection is lost!" Then
            End If
        End If
    End Sub
End Class
