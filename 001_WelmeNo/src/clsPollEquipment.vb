' Sets up one polling object for equipment that talks over Modbus TCP, keeping the connection,
' datasets, log counters and parsed date and time parts in shared fields. The constructor loads
' the equipment list through CheckTotalEquipments(0). It then empties four output folders under
' strStartupPath. Any error in either step is written to the error log rather than raised.
Option Explicit On
Imports System.Text
Imports System.IO
Imports System.Windows.Forms
Imports WelmeNo.ModbusTCP

Partial Public Class clsPollEquipment

    Private m_ThreadIndex As Integer
    Private objClsModbus As ModbusTCP.Master

    Private myLocalDataRow As DataRow
    Private myEquipmentDataSet As DataSet
    Private myDataSet As DataSet
    Private myWriteDataSet As DataSet
    Private myWriteDataTable As DataTable
    Private IOStatusDataSet As DataSet
    Private AlarmLoopUpCode As DataSet
    Private RunningHours1 As DataSet
    Private tempDataSet As DataSet
    ''' <summary>
    ''' Unlike the other datasets, this one exists from construction, named "AlarmLog", rather than
    ''' staying Nothing until assigned.
    ''' </summary>
    Private BioAlarmDataSet As New DataSet("AlarmLog")
    Private NewRow As DataRow = Nothing
    Private m_NotifyMainWindow As NotifyMainWindow

    Private intTempStartAddres As Integer = 14
    Private intHumidity As Integer = 34

    Private lngSingleDataRow() As Long
    Private intCopyLength As Integer
    Private intCopyLength1 As Integer
    Private intDeleteDataLogStatus As Integer
    Private intDeleteAlarmLogStatus As Integer
    ''' <summary>
    ''' A VB upper bound of 4 gives five elements, indexes 0 to 4, as in the other count arrays.
    ''' </summary>
    Private intReadDataLogCount(4) As Integer

    Private intReadAlarmLogCount(4) As Integer

    Private strDate As String = String.Empty
    Private strMonth As String = String.Empty
    Private strHours As String = String.Empty
    Private strMin As String = String.Empty
    Private stryear As String = String.Empty
    Private strQuery As String = String.Empty
    Private strLogDateTime As String = String.Empty
    Private strLogDateTime1 As String = String.Empty
    Private strAlarmCode As String = String.Empty

    Private strDoorAccessUser() As String
    Private strDoorAccessUserCode() As String

    Private Const intTemp As Integer = 1
    Private Const intTempHumidity As Integer = 2

    Private Const intIOStatus As Integer = 3
    Private Const intRunningHours As Integer = 4
    Private Const intDataCount As Integer = 5
    Private Const intDataLog As Integer = 6
    Private Const intDeleteDataLog As Integer = 7
    Private Const intAlarmCount As Integer = 8
    Private Const intAlarmLog As Integer = 9

    Private intCheckDataLogCount0 As Integer
    Private intCheckDataLogCount1 As Integer
    Private intCheckDataLogCount2 As Integer
    Private intCheckDataLogCount3 As Integer
    Private intCheckAlarmLogCount0 As Integer
    Private intCheckAlarmLogCount1 As Integer
    Private intCheckAlarmLogCount2 As Integer
    Private intCheckAlarmLogCount3 As Integer
    Private dblValue() As Byte


    Private intDataLogCount As Integer
    ''' <summary>
    ''' Starts at 10, while intDataLogCount starts at the Integer default of 0.
    ''' </summary>
    Private intAlarmLogCount As Integer = 10
    Private intPLCDataLogCount(4) As Integer
    Private intPLCAlarmLogCount(4) As Integer
    Private sb As StringBuilder
    Private RealTimeFlag As Boolean

    Private IOStatusFlag As Boolean
    Private RunningHoursFlag As Boolean
    Private directoryName As String = ""

#Region "subRoutines & Functions"

#Region "Constructor & Destructor"

    Public Sub New()
        Try
            ' This runs before any deletion, so if it throws, no files are removed.
            myEquipmentDataSet = CheckTotalEquipments(0)
            ' Each pass sets the shared directoryName field to one folder. Pass 1 is REALTIME and
            ' pass 4 is SYSTEM_DIAGNOSIS.
            For i As Integer = 1 To 4
                If i = 1 Then
                    directoryName = strStartupPath & "\REALTIME\"
                ElseIf i = 2 Then
                    directoryName = strStartupPath & "\IOSTATUS\"
                ElseIf i = 3 Then
                    directoryName = strStartupPath & "\RUNNINGHOURS\"
                ElseIf i = 4 Then
                    directoryName = strStartupPath & "\SYSTEM_DIAGNOSIS\"
                End If

                ' TopDirectoryOnly deletes only the files directly in each folder and leaves
                ' subfolders untouched. If a folder is missing, GetFiles throws, and the later
                ' folders are not cleared.
                For Each foundFile As String In Directory.GetFiles(directoryName, "*.*", SearchOption.TopDirectoryOnly)

                    File.Delete(foundFile)
                Next
            Next
        Catch ex As Exception
            ' The error is logged and the constructor returns normally, so the object exists even
            ' if the dataset or folder cleanup failed.
            WriteErrorLogFile(ex.ToString, "PollEquipment-Sub New")
        End Try
    End Sub

#End Region

#End Region

End Class
