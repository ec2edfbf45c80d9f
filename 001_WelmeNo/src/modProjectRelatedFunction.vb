' Shared helpers for equipment-monitoring code. They format numbers and decode register bytes,
' call a central SOAP web service, send files to a message queue, and keep local XML and text
' files under strStartupPath. Web calls go one of two ways. Most wrappers put a compiled-in
' EquipmentWebService proxy in the shared SiteService field, make one call and dispose the proxy
' in Finally. The rest go through CallToWebService, which builds a proxy from the service's WSDL
' at run time and caches it per address. Most failures are appended to WriteErrorLogFile's daily
' XML log, and callers get Nothing or an empty DataSet instead of an exception. Local state files
' are first written with a fixed layout, then loaded into DataSets, changed and written back;
' program-wide values such as strStartupPath and strCompanyId must be set before these methods
' run.
Imports System.Web.Services
Imports System.Web.Services.Description
Imports System.Xml.Serialization
Imports System.CodeDom
Imports System.CodeDom.Compiler
Imports System.Net
Imports System.IO
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Configuration
Imports System.Xml
Imports System.Xml.XPath
Imports System.Messaging
Imports System.Security
Imports System.Windows.Forms

Module modProjectRelatedFunction
    ''' <summary>
    ''' WebClient used only to download WSDL inside CallToWebService; a new one is created for each
    ''' download and disposed in that method's Finally.
    ''' </summary>
    Private client As System.Net.WebClient
    ''' <summary>
    ''' Reference list handed to the in-memory compiler; it is rebuilt before each compile, so its
    ''' contents matter only inside CallToWebService.
    ''' </summary>
    Dim assemblyReferences As String()
    ' CallToWebService's compiled proxy for each address.
    Private proxyAssemblies As New System.Collections.Concurrent.ConcurrentDictionary(Of String, System.Reflection.Assembly)
    ''' <summary>
    ''' Holds the raw reply of GetServerXMLFile in GetServerXMLWriteFile until it is converted to a
    ''' DataSet.
    ''' </summary>
    Dim json_result As Object
    ''' <summary>
    ''' Shared compiled-in proxy: each wrapper below assigns a fresh instance, makes one call and
    ''' disposes it in its Finally.
    ''' </summary>
    Dim SiteService As WelmeNo.EquipmentWebService.EquipmentWebService

    ''' <summary>
    ''' Win32 call; passing -1 for both sizes asks Windows to trim the process working set, paging
    ''' memory out of RAM without freeing any managed objects.
    ''' </summary>
    Private Declare Function SetProcessWorkingSetSize Lib "kernel32.dll" (ByVal hProcess As IntPtr, ByVal dwMinimumWorkingSetSize As Int32, ByVal dwMaximumWorkingSetSize As Int32) As Int32
    ''' <summary>
    ''' Forces a full collection, lets pending finalizers run, then trims the working set so the
    ''' process's resident memory drops; failures are only logged.
    ''' </summary>
    Public Sub ReleaseMemory()
        Try
            GC.Collect()
            GC.WaitForPendingFinalizers()

            ' The kernel32 call exists only on NT-family Windows, so other platforms skip the
            ' trim.
            If Environment.OSVersion.Platform = PlatformID.Win32NT Then
                SetProcessWorkingSetSize(System.Diagnostics.Process.GetCurrentProcess().Handle, -1, -1)
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReleaseMemory")
        End Try
    End Sub

    ''' <summary>
    ''' Starts Restart.bat from the startup folder and returns at once without waiting for it to
    ''' finish; a failure to start it is ignored without any log entry.
    ''' </summary>
    Public Sub RestartService()
        Try

            Dim info As ProcessStartInfo = New ProcessStartInfo(strStartupPath + "/Restart.bat")
            info.CreateNoWindow = True
            info.WindowStyle = ProcessWindowStyle.Hidden
            ' UseShellExecute must be False for CreateNoWindow to take effect, so the batch runs
            ' without a console window.
            info.UseShellExecute = False
            Dim proc As Process = Process.Start(info)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Left-pads with zeros to at least four characters; longer input comes back unchanged. The
    ''' loop counts down from 3 to the current length and adds one zero per pass: "7" runs i = 3, 2,
    ''' 1 and gives "0007", and an empty string or Nothing gives "0000".
    ''' </summary>
    Public Function MakeString(ByVal strString As String) As String
        Try
            MakeString = strString
            Dim i As Integer
            If Len(strString) < 4 Then
                For i = 3 To Len(strString) Step -1
                    strString = "0" & strString
                Next i
            End If
            MakeString = strString
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "MakeString")
        End Try
    End Function

    ''' <summary>
    ''' Pads to intLength characters; the loop runs intLength - Len times. Hex(10) is "A", so
    ''' MakeString("A", 2) runs once (i = 1) and returns "0A". Input already at or beyond intLength
    ''' is returned as is, never cut.
    ''' </summary>
    Public Function MakeString(ByVal strString As String, ByVal intLength As Integer) As String
        Try
            MakeString = strString
            Dim i As Integer
            If Len(strString) < intLength Then
                For i = intLength - 1 To Len(strString) Step -1
                    strString = "0" & strString
                Next i
            End If
            MakeString = strString
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "MakeString")
        End Try
    End Function

    ''' <summary>
    ''' Counting-up form of the same padding, with no error handling and an Object return: "5" with
    ''' length 3 runs i = 1, 2 and returns "005".
    ''' </summary>
    Function MakeString1(ByVal strString As String, ByVal intStringlength As Integer)
        Dim i As Integer
        For i = Len(strString) To intStringlength - 1
            strString = "0" & strString
        Next
        Return strString
    End Function

    ''' <summary>
    ''' Pads to two characters: one pass for a single character ("9" becomes "09"), two passes for
    ''' an empty string ("00"); two or more characters come back unchanged.
    ''' </summary>
    Public Function Make2DigitString(ByVal strString As String) As String
        Try
            Make2DigitString = strString
            Dim i As Integer
            If Len(strString) < 2 Then
                For i = 1 To Len(strString) Step -1
                    strString = "0" & strString
                Next i
            End If
            Make2DigitString = strString
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "Make2DigitString")
        End Try
    End Function

    Public Function GetAlarmDesc(ByVal intAlarmCode As Integer)
        GetAlarmDesc = ""
        Dim RetVal As Double = 0
    End Function

    ''' <summary>
    ''' Joins two byte values, high byte first, into a 16-bit number read as signed. Each value
    ''' becomes two hex digits, so 0x01 and 0x2C give "012C" = 300, and 0xFF, 0xFE give "FFFE" =
    ''' 65534. The hex text is parsed base 16, passed through a string and converted back to Long by
    ''' the return type.
    ''' </summary>
    Public Function GetRegisterValue(ByVal intFirstValue As Integer, ByVal intSecondValue As Integer) As Long
        GetRegisterValue = Convert.ToInt64(MakeString(Hex(intFirstValue), 2) + MakeString(Hex(intSecondValue), 2), 16).ToString
        ' Values above 32768 are mapped to their negative two's-complement form: 65534 - 65536 =
        ' -2.
        If GetRegisterValue > 32768 Then
            GetRegisterValue = GetRegisterValue - 65536
        End If
    End Function

    ''' <summary>
    ''' Decodes a byte buffer as consecutive big-endian 16-bit signed registers, two bytes per
    ''' result, so the buffer is expected to hold an even number of bytes. Bytes {0x00, 0x64, 0xFF,
    ''' 0x9C} give {100, -100}.
    ''' </summary>
    Public Function GetDataValue(ByVal values As Byte()) As Long()
        Dim result As Long()
        Dim counter As Integer = 0
        ' values.Length / 2 is floating-point division converted to Integer for the upper bound; 4
        ' bytes give bound 1, that is two slots.
        ReDim result(values.Length / 2 - 1)
        For i As Integer = 0 To result.Length - 1 Step 1
            result(i) = GetRegisterValue(values(counter), values(counter + 1))
            counter = counter + 2
        Next i
        Return result
    End Function

    ''' <summary>
    ''' Builds binary digits by repeated Mod 2 and integer division by 2, putting each new bit in
    ''' front. 6 gives bit 0, then 3 gives 1 ("10"), then 1 gives 1 ("110"), and the loop stops at
    ''' 0. Zero returns "0" because the first digit is taken before the loop.
    ''' </summary>
    Public Function DecimalToBinary(ByVal DecimalNum As Long) As String
        Dim TempNumber As Long
        TempNumber = DecimalNum
        ' Str puts a leading space before non-negative numbers, which Trim removes.
        DecimalToBinary = Trim(Str(TempNumber Mod 2))
        TempNumber = TempNumber \ 2     'The divisor
        While TempNumber <> 0
            DecimalToBinary = Trim(Str(TempNumber Mod 2)) & DecimalToBinary
            TempNumber = TempNumber \ 2 'The divisor
        End While
    End Function

    ''' <summary>
    ''' Calls a web method without a compiled-in proxy. The first call for an address downloads the
    ''' WSDL, generates a SOAP 1.2 client class and compiles it in memory; later calls use that
    ''' class again. methodName is invoked by reflection. A DataSet comes
    ''' back only for action "R" with a non-empty XML reply; every other path returns Nothing.
    ''' </summary>
    Public Function CallToWebService(ByVal webServiceAsmxUrl As String, _
    ByVal serviceName As String, ByVal methodName As String, ByVal args As Object(), Optional ByVal strActionType As String = "R") As DataSet
        ' Stage marker included in the error log entry, so a failure can be placed in the
        ' download, import, compile or invoke step.
        Dim stream As Stream = Nothing
        Dim spcode As Integer = 0
        Dim results As String = String.Empty
        Dim myDataSet As New DataSet
        CallToWebService = Nothing
        Try
            Dim proxyAssembly As System.Reflection.Assembly = Nothing
            ' A proxy already compiled for this address skips every download and compile step and
            ' jumps to instantiation. The cache is keyed by address only, so calls sharing it may
            ' use different serviceName and methodName values.
            If proxyAssemblies.TryGetValue(webServiceAsmxUrl, proxyAssembly) Then GoTo CreateProxy
            client = New System.Net.WebClient
            spcode = 1
            ' The service description is fetched from the address with ?wsdl appended.
            stream = client.OpenRead(webServiceAsmxUrl + "?wsdl")
            spcode = 2
            Dim description As ServiceDescription = ServiceDescription.Read(stream)
            spcode = 3
            Dim importer As ServiceDescriptionImporter = New ServiceDescriptionImporter

            ' Generates the client from the SOAP 1.2 binding of the description.
            importer.ProtocolName = "Soap12"
            importer.AddServiceDescription(description, Nothing, Nothing)
            spcode = 4
            importer.Style = ServiceDescriptionImportStyle.Client
            ' GenerateProperties makes the generated data classes expose properties rather than
            ' public fields.
            importer.CodeGenerationOptions = CodeGenerationOptions.GenerateProperties
            spcode = 5
            Dim nmspace As CodeNamespace = New CodeNamespace
            Dim unit1 As CodeCompileUnit = New CodeCompileUnit
            unit1.Namespaces.Add(nmspace)
            spcode = 6
            ' Import writes the generated proxy code into nmspace inside unit1. Any nonzero
            ' warning set aborts with Nothing, and nothing is cached, so the next call to the same
            ' address downloads the WSDL again.
            Dim warning As ServiceDescriptionImportWarnings = importer.Import(nmspace, unit1)
            If warning > 0 Then
                WriteErrorLogFile(spcode.ToString + " warning > 0", "CallToWebService")
                Exit Function
            End If
            spcode = 7
            ' The generated code is compiled as Visual Basic against the references listed next,
            ' which cover the SOAP client base classes, XML and DataSet types the proxy can use.
            Dim provider1 As CodeDomProvider = CodeDomProvider.CreateProvider("VB")
            assemblyReferences = New String() {"System.dll", "System.Web.Services.dll", "System.Web.dll", "System.Xml.dll", "System.Data.dll"}
            Dim parameters As CompilerParameters = New CompilerParameters(assemblyReferences)
            ' An assembly loaded this way stays in the process until it exits, so it is compiled
            ' once per address and kept in proxyAssemblies.
            parameters.GenerateInMemory = True
            Dim results1 As CompilerResults = provider1.CompileAssemblyFromDom(parameters, unit1)
            spcode = 8
            If results1 Is Nothing Then
                CallToWebService = Nothing
                Exit Function
            End If
            ' Compiler errors are joined one per line into a single log entry; the call returns
            ' Nothing and, as with warnings, the address stays uncached.
            If results1.Errors.Count > 0 Then
                spcode = 9
                Dim oneError As CompilerError
                For Each oneError In results1.Errors
                    If results <> String.Empty Then results += vbNewLine
                    results += oneError.ErrorText.ToString
                Next
                oneError = Nothing
                spcode = 10
                WriteErrorLogFile(results, "results.Errors.Count-CallToWebService")
                Exit Function
            End If
            proxyAssembly = results1.CompiledAssembly
            ' Only a successful compile is stored, so the download-and-compile path runs once per
            ' address; the indexer overwrites if two threads compiled the same address at once.
            proxyAssemblies(webServiceAsmxUrl) = proxyAssembly
CreateProxy:
            ' A serviceName or methodName that does not match the generated class surfaces as an
            ' exception in the Catch, logged with spcode 8 (0 with a kept proxy).
            Dim obj As Object = proxyAssembly.CreateInstance(serviceName)
            ' GetMethod looks up by name alone; args must match the remote method's parameters in
            ' count and type for Invoke to succeed.
            Dim method As System.Reflection.MethodInfo = obj.GetType.GetMethod(methodName)

            ' Any action other than "R" counts as a write: the method runs and its reply is
            ' dropped.
            If strActionType = "R" Then
                ' ToString treats the reply as XML text; a Nothing reply throws here and ends up
                ' in the Catch.
                Dim result As String = method.Invoke(obj, args).ToString
                Dim ds As New DataSet

                If result.Length > 0 Then
                    Dim readerSettings As New XmlReaderSettings
                    ' DTDs are skipped and no resolver is set, so parsing the reply loads no
                    ' external files or entities.
                    readerSettings.DtdProcessing = DtdProcessing.Ignore
                    readerSettings.XmlResolver = Nothing
                    ' ReadXml infers tables and columns from the reply, so the DataSet's shape
                    ' follows whatever XML the service sends.
                    ds.ReadXml(XmlReader.Create(New StringReader(result), readerSettings))
                    CallToWebService = ds
                End If
                ds.Dispose()
            Else
                method.Invoke(obj, args)
            End If
            ' On the cached path provider1 was never assigned, so this is skipped.
            If Not provider1 Is Nothing Then provider1.Dispose()
        Catch ex As Exception
            CallToWebService = Nothing
            WriteErrorLogFile(spcode.ToString + vbNewLine + methodName + vbNewLine + ex.ToString, "CallToWebService")
        Finally
            If Not client Is Nothing Then
                Call client.Dispose()
            End If
            If Not stream Is Nothing Then
                Call stream.Dispose()
            End If
            If Not myDataSet Is Nothing Then
                myDataSet.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' For two or more characters, returns the XOR of all ASCII bytes of command as uppercase hex
    ''' without zero padding: for "AB", 0x41 Xor 0x42 = 0x03, returned as "3". One character or an
    ''' empty string leaves the running value at 0 and returns "0". Non-ASCII characters are encoded
    ''' as '?' (0x3F) first, and any exception returns an empty string.
    ''' </summary>
    Public Function GetCRCCheksum(ByVal command As String) As String
        Try
            Dim spcode As Integer = Nothing
            Dim results As String = String.Empty
            Dim i As Integer
            Dim strLength As Integer = command.Length
            Dim HexValue(strLength - 1) As String
            Dim Constr As New ASCIIEncoding
            Dim strHexValue = Constr.GetBytes(command)

            For i = 0 To strHexValue.Length - 1
                ' Each byte goes to hex text and back to an integer before the XOR, so the
                ' arithmetic works on the byte values themselves.
                HexValue(i) = String.Format("{0:X}", strHexValue(i))

                If i >= 1 Then
                    If i = 1 Then
                        ' The first XOR pairs bytes 0 and 1; every later byte is folded into the
                        ' running value.
                        spcode = Convert.ToInt32(HexValue(0).ToString, 16) Xor Convert.ToInt32(HexValue(i).ToString, 16)
                    Else
                        spcode = spcode Xor Convert.ToInt32(HexValue(i).ToString, 16)
                    End If
                End If
            Next
            Return spcode.ToString("X")
        Catch ex As Exception
            Return String.Empty
        End Try

    End Function

    ''' <summary>
    ''' Formats a date as year/month/day hour:minute:second with no zero padding: 7 minutes and 4
    ''' seconds past 9 shows as 9:7:4, and month and day also lose their leading zeros. DBNull
    ''' returns the literal text "NUll"; any other input that is not a date throws on the
    ''' conversion.
    ''' </summary>
    Public Function TranslateDateTime(ByVal strValue As Object) As String
        If Not IsDBNull(strValue) Then
            Dim dt As DateTime = strValue
            Return dt.Year & "/" & dt.Month & "/" & dt.Day & " " & DateAndTime.Hour(dt) & ":" & DateAndTime.Minute(dt) & ":" & DateAndTime.Second(dt)
        Else
            Return "NUll"
        End If
    End Function

    ''' <summary>
    ''' Pattern shared by the compiled-proxy wrappers: a new proxy goes into SiteService, the remote
    ''' result is returned, and Finally disposes the proxy even after the Return. On an exception
    ''' the error is logged and the function returns Nothing, so callers must check for it.
    ''' </summary>
    Public Function CheckTotalEquipments(ByVal lngEquipmentMasterId As Long) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetEquipmentDetails(strCompanyId, lngEquipmentMasterId)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "EquipmentDetails")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same proxy pattern with no arguments; Nothing on failure.
    ''' </summary>
    Public Function GetCommFaliure() As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetCommFailiure()
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "GetCommFailiure")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Only an existing appSettings key can change. An unknown key makes Settings(strName) return
    ''' Nothing, the access to Value throws, and the error is swallowed with the file untouched.
    ''' RefreshSection makes the next AppSettings read return the saved value instead of the cached
    ''' one. The data-log and alarm-log push workers save at the same moments: one save at a time, or
    ''' a read during another's rewrite leaves the file empty.
    ''' </summary>
    Public Sub UpdateAppConfig(ByVal strName As String, ByVal strValue As String)
        SyncLock objAppConfigLock
            Try
                Dim xmlDoc As System.Configuration.Configuration = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
                xmlDoc.AppSettings.Settings(strName).Value = strValue
                ' Modified mode writes back only the settings that changed and keeps the rest of
                ' the file as loaded.
                xmlDoc.Save(ConfigurationSaveMode.Modified)
                ConfigurationManager.RefreshSection("appSettings")
            Catch ex As Exception
            End Try
        End SyncLock
    End Sub
    ''' <summary>
    ''' A single object for the whole process, so every UpdateAppConfig call, from any thread, waits
    ''' on the same lock.
    ''' </summary>
    Private ReadOnly objAppConfigLock As New Object


    ''' <summary>
    ''' Unlike the other wrappers, this one keeps its proxy in a local variable that shadows the
    ''' module field. On failure it returns the empty DataSet created up front rather than Nothing.
    ''' </summary>
    Public Function GetServerXMLWriteFile() As DataSet
        Dim SiteService As New WelmeNo.EquipmentWebService.EquipmentWebService
        Dim myDataSet As New DataSet
        Try
            json_result = SiteService.GetServerXMLFile(strCompanyId)
            ' Implicit conversion from Object: a reply that is not a DataSet throws
            ' InvalidCastException, which is logged like a transport error.
            myDataSet = json_result
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "GetServerXMLFile")
        End Try
        Return myDataSet
    End Function


    ''' <summary>
    ''' Same remote call as GetServerXMLWriteFile, but through the shared field with disposal; an
    ''' empty DataSet, not Nothing, comes back on failure.
    ''' </summary>
    Public Function ReadEquipmentWriteFile() As DataSet
        Dim myDataSet As New DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            myDataSet = SiteService.GetServerXMLFile(strCompanyId)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReadEquipmentType")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
        Return myDataSet
    End Function

    ''' <summary>
    ''' Goes through CallToWebService with action "R" (the omitted last argument) and a single
    ''' empty-string argument. The result is Nothing when the proxy cannot be built, the call fails
    ''' or the reply is empty.
    ''' </summary>
    Public Function ReadServerDiagnosisFile() As DataSet
        Try
            Dim MethodArgus(0) As String
            MethodArgus(0) = ""

            ReadServerDiagnosisFile = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "GetServerDiagnosisFile", MethodArgus,)

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReadServerDiagnosisFile")
        End Try
    End Function


    ''' <summary>
    ''' Same steps as MSMQ below, line for line; the comments there apply here too.
    ''' </summary>
    Public Function MSMQ_bak(ByVal strFileName As String, ByVal strFilePath As String, ByVal strQueName As String, ByVal strEquipmentMasterId As String) As Short
        Dim messageQue As MessageQueue = Nothing
        MSMQ_bak = 0
        Dim intMSMQCounter As Integer = 0
        Try
            Try
                blnDataMMQFailure = True
                messageQue = New MessageQueue("FormatName:Direct=TCP:" & strServerIP & "\private$\" & strQueName)
                Dim rdr As MessageEnumerator = messageQue.GetMessageEnumerator2()
                rdr.MoveNext()

                Call UpdateSystemDiagnosis("MSMQStatus", "CONNECTION SUCCESSFULL ON : " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), strEquipmentMasterId)

            Catch msgex As MessageQueueException
                If msgex.MessageQueueErrorCode.ToString <> "AccessDenied" Then
                    MSMQ_bak = 0
                    Call UpdateSystemDiagnosis("MSMQStatus", "CONNECTION FAILURE ON : " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), strEquipmentMasterId)

                    messageQue.Close()
                    WriteErrorLogFile(msgex.Message, "MSMQ")
                    intMSMQCounter = intMSMQCounter + 1

                    If intMSMQCounter > 3 Then
                        blnDataMMQFailure = False
                        intMSMQCounter = Nothing
                    End If
                End If
            End Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument
            xmlDoc.Load(strFilePath)
            Dim mssg As New System.Messaging.Message
            mssg.Label = strFileName
            mssg.Body = xmlDoc.InnerXml
            messageQue.Send(mssg)
            MSMQ_bak = 1
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "MSMQ")
        Finally
            If Not messageQue Is Nothing Then
                messageQue.Dispose()
                messageQue.Close()
            End If
        End Try

    End Function

    ''' <summary>
    ''' Sends the XML file at strFilePath as one message, labelled strFileName, to a private queue
    ''' on strServerIP, and returns 1 once Send returns without error, otherwise 0. Before sending,
    ''' it opens an enumerator and calls MoveNext, which reads from the queue and so contacts it.
    ''' The result of that probe is written to this equipment's entry in the system diagnosis file.
    ''' </summary>
    Public Function MSMQ(ByVal strFileName As String, ByVal strFilePath As String, ByVal strQueName As String, ByVal strEquipmentMasterId As String) As Short
        Dim messageQue As MessageQueue = Nothing
        MSMQ = 0
        Dim intMSMQCounter As Integer = 0
        Try
            Try
                blnDataMMQFailure = True
                ' A direct TCP format name addresses the queue by IP address, so no directory
                ' lookup is involved.
                messageQue = New MessageQueue("FormatName:Direct=TCP:" & strServerIP & "\private$\" & strQueName)
                Dim rdr As MessageEnumerator = messageQue.GetMessageEnumerator2()
                rdr.MoveNext()
                Call UpdateSystemDiagnosis("MSMQStatus", "CONNECTION SUCCESSFULL ON : " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), strEquipmentMasterId)
            Catch msgex As MessageQueueException
                ' An AccessDenied error from the probe is not treated as a failure: no status is
                ' written, nothing is logged, and the send still runs. Any other queue error marks
                ' the connection as failed and is logged, and the send is still attempted.
                ' Exceptions of other types skip the send and go to the outer Catch.
                If msgex.MessageQueueErrorCode.ToString <> "AccessDenied" Then
                    MSMQ = 0
                    Call UpdateSystemDiagnosis("MSMQStatus", "CONNECTION FAILURE ON : " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), strEquipmentMasterId)
                    messageQue.Close()
                    WriteErrorLogFile(msgex.Message, "MSMQ")
                    intMSMQCounter = intMSMQCounter + 1
                    If intMSMQCounter > 3 Then
                        blnDataMMQFailure = False
                        intMSMQCounter = Nothing
                    End If
                End If
            End Try
            Dim xmlDoc As XmlDocument
            xmlDoc = New XmlDocument
            ' The file is parsed first, so a malformed file fails before anything is sent; the
            ' body is the document's markup as one string, serialized by the queue's default XML
            ' formatter.
            xmlDoc.Load(strFilePath)
            Dim mssg As New System.Messaging.Message
            mssg.Label = strFileName
            mssg.Body = xmlDoc.InnerXml
            messageQue.Send(mssg)
            MSMQ = 1
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "MSMQ")
        Finally
            If Not messageQue Is Nothing Then
                messageQue.Dispose()
                messageQue.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes one line to a text log chosen by intLogData; each file name ends with
    ''' strLogEquipmentId. Mode 0 writes a monthly file in LogFiles, upper-cased after a "System
    ''' Date Time :" prefix. Mode 1 writes a daily file in LogFiles, kept as given after a tab and
    ''' "|". Modes 2 and 3 write monthly Diagnosis and CommFailure files in the startup folder,
    ''' formatted like mode 0. Other values only ensure LogFiles exists. Every error is swallowed,
    ''' so a logging problem never reaches the caller.
    ''' </summary>
    Public Sub WriteLogFile(ByVal strMsg As String, ByVal intLogData As Integer, Optional ByVal strLogEquipmentId As String = "")
        Dim objWriter As System.IO.StreamWriter
        Try
            If Not Directory.Exists(strStartupPath & "\LogFiles") Then
                Directory.CreateDirectory(strStartupPath & "\LogFiles")
            End If

            ' Month names come from Now.ToString("MMM-yyyy"), so file names follow the current
            ' culture's month abbreviations.
            If intLogData = 0 Then
                If File.Exists(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    objWriter = File.AppendText(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine("System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper())
                Else
                    objWriter = File.CreateText(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine("System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper())
                End If

                ' Each write deletes the file for the previous calendar month, so once the month
                ' turns only the current month's file is kept. A file two or more months old stays
                ' if nothing was written in the month after it.
                If File.Exists(strStartupPath & "\LogFiles\LogFile-" & Now.AddMonths(-1).ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    File.Delete(strStartupPath & "\LogFiles\LogFile-" & Now.AddMonths(-1).ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                End If
            End If

            If intLogData = 1 Then
                If Not Directory.Exists(strStartupPath & "\LogFiles") Then Directory.CreateDirectory(strStartupPath & "\LogFiles")
                If File.Exists(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("dd-MM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    objWriter = File.AppendText(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("dd-MM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & "|" & strMsg)
                Else
                    objWriter = File.CreateText(strStartupPath & "\LogFiles\LogFile-" & Now.ToString("dd-MM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine(Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & "|" & strMsg)
                    ' Daily files are pruned only when a new day's file is created, and only the
                    ' file exactly seven days older; a day with no log entry skips its pruning and
                    ' leaves that week-old file in place.
                    If File.Exists(strStartupPath & "\LogFiles\LogFile-" & Now.AddDays(-7).ToString("dd-MM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                        File.Delete(strStartupPath & "\LogFiles\LogFile-" & Now.AddDays(-7).ToString("dd-MM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    End If
                End If
            End If

            If intLogData = 2 Then
                If File.Exists(strStartupPath & "\Diagnosis-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    objWriter = File.AppendText(strStartupPath & "\Diagnosis-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine("System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper())
                Else
                    objWriter = File.CreateText(strStartupPath & "\Diagnosis-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine("System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper())
                End If

                If File.Exists(strStartupPath & "\Diagnosis-" & Now.AddMonths(-1).ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    File.Delete(strStartupPath & "\Diagnosis-" & Now.AddMonths(-1).ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                End If
            End If

            If intLogData = 3 Then
                If File.Exists(strStartupPath & "\CommFailure-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    objWriter = File.AppendText(strStartupPath & "\CommFailure-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine("System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper())
                Else
                    objWriter = File.CreateText(strStartupPath & "\CommFailure-" & Now.ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                    objWriter.WriteLine("System Date Time : " & Now.ToString("yyyy-MM-dd HH:mm:ss") & vbTab & strMsg.ToUpper())
                End If

                If File.Exists(strStartupPath & "\CommFailure-" & Now.AddMonths(-1).ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini") Then
                    File.Delete(strStartupPath & "\CommFailure-" & Now.AddMonths(-1).ToString("MMM-yyyy") & "-" & strLogEquipmentId & ".ini")
                End If
            End If

        Catch ex As Exception
        Finally
            ' Only one branch runs per call, so at most one writer needs closing here.
            If Not objWriter Is Nothing Then
                objWriter.Dispose()
                objWriter.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Sends the id and soft key to the service and returns its DataSet, or Nothing after logging;
    ''' CheckActivation reads ActivationKey from the first row of the reply.
    ''' </summary>
    Public Function GetActivationKey(ByVal Id As String, ByVal strSoftKey As String) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetActivationKey(Id, strSoftKey)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "Activation")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' CheckActivation passes "1" after a key match and "0" after a mismatch, and in the match case
    ''' reads ActivationKey from the first row of the reply.
    ''' </summary>
    Public Function GetActivationKeyDeatils(ByVal Id As String, ByVal strValue As String) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetActivationKeyDeatils(Id, strValue)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "Activation")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Divides the raw reading by 10 to the power of the resolution (1 to 4), then formats it with
    ''' exactly one decimal, a leading zero and no grouping. 1234 at resolution 2 becomes 12.34 and
    ''' shows as "12.3". At resolution 0 or above 4 it stays 1234 and shows as "1234.0". On error it
    ''' logs and returns Nothing.
    ''' </summary>
    Public Function DisplayChannelValue(ByVal dblChValue As Double, ByVal intResolution As Integer) As String
        Try
            If intResolution = 1 Then
                dblChValue = dblChValue / 10
            ElseIf intResolution = 2 Then
                dblChValue = dblChValue / 100
            ElseIf intResolution = 3 Then
                dblChValue = dblChValue / 1000
            ElseIf intResolution = 4 Then
                dblChValue = dblChValue / 10000
            End If
            Return FormatNumber(dblChValue.ToString, 1, TriState.True, TriState.False, TriState.False)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "DisplayChannelValue")
        End Try
    End Function


    ''' <summary>
    ''' Id is a UInt16, so only 0 to 65535 can be passed; the second argument is always the fixed
    ''' text "2".
    ''' </summary>
    Public Function GetEquipmentParameters(ByVal Id As UInt16) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetEquipmentParameters(Id, "2")
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "EquipmentParameters")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function


    Public Function GetIOStatusDefualtValue(ByVal EquipmentTypeGroup As String) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetIOStatusDefaultValue(EquipmentTypeGroup)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "IOStatus")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Invokes the remote method GetAlarmLookUpCode, with the group as its only argument, through
    ''' the runtime-compiled proxy. The reply is parsed into a DataSet, or Nothing comes back on
    ''' failure.
    ''' </summary>
    Public Function GetRunningHours(ByVal EquipmentTypeGroup As String) As DataSet
        Try
            Dim MethodArgus(0) As String
            MethodArgus(0) = EquipmentTypeGroup
            GetRunningHours = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "GetAlarmLookUpCode", MethodArgus,)

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "RunningHours")
        End Try
    End Function

    ''' <summary>
    ''' Same remote method as GetRunningHours, but through the compiled proxy and with CommCode as a
    ''' second argument.
    ''' </summary>
    Public Function GetAlarmLoopUpCode(ByVal EquipmentTypeGroup As String, ByVal CommCode As String) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.GetAlarmLookUpCode(EquipmentTypeGroup, CommCode)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "AlarmLookUpCode")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the service's string reply directly; Nothing after logging on failure.
    ''' </summary>
    Public Function EquipmentStatusXML(ByVal Type As String, ByVal Status As String, ByVal Id As String) As String
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.EquipmentStatusXML(Type, Status, Id)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "EquipmentStatusXML")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes through CallToWebService with action "W", so the remote reply is discarded and the
    ''' result is Nothing in every case; success or failure shows only in the error log.
    ''' </summary>
    Public Function InsertDataLog(ByVal Id As String, ByVal xmlString As String) As DataSet
        Try
            Dim MethodArgus(1) As String
            MethodArgus(0) = Id
            MethodArgus(1) = xmlString
            InsertDataLog = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "InsertDataLog", MethodArgus, "W")
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "InsertDataLog")
        End Try
    End Function

    ''' <summary>
    ''' Same write path with the XML as the only argument; the result is always Nothing.
    ''' </summary>
    Public Function InsertRunningHours(ByVal xmlString As String) As DataSet
        Try
            Dim MethodArgus(0) As String
            MethodArgus(0) = xmlString
            InsertRunningHours = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "InsertRunningHours", MethodArgus, "W")
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "InsertRunningHours")
        End Try
    End Function

    Public Function EquipmentMasterUpdate(ByVal myDataSet As DataSet) As DataSet
        Dim LocalDataSet(0) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.EquipmentMasterUpdate(myDataSet)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "EquipmentMasterUpdate")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function


    ''' <summary>
    ''' strCompanyId is added as the last remote argument, so callers supply only the code, id and
    ''' status.
    ''' </summary>
    Public Function EquipmentWriteXMLETUpdate(ByVal strPLCCode As String, ByVal Id As String, ByVal strStatus As String) As String
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.EquipmentXMLETUpdate(strPLCCode, Id, strStatus, strCompanyId)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "EquipmentWriteXMLETUpdate")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    Public Function UpdateEquipmentXML(ByVal EquipmentMasterId As String, ByVal Type As String, ByVal Status As String, ByVal StatusDescription As String) As DataSet
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.UpdateEquipmentXML(EquipmentMasterId, Type, Status, StatusDescription)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "UpdateEquipmentXML")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Returns the service's integer reply; on failure the function's default 0 comes back, which
    ''' callers cannot tell apart from a genuine 0.
    ''' </summary>
    Public Function InsertAlarmLog(ByVal Id As String, ByVal xmlString As String) As Integer
        Try
            SiteService = New WelmeNo.EquipmentWebService.EquipmentWebService
            Return SiteService.InsertAlarmLog(Id, xmlString)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "InsertAlarmLog")
        Finally
            If Not SiteService Is Nothing Then
                SiteService.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Appends one ErrorLogFile entry (time, section, message) to a daily XML file under ERRORLOG,
    ''' first creating the file with an empty ErrorLog root. The whole file is loaded and saved on
    ''' every call, so each entry costs more as the day's log grows. Every exception is swallowed,
    ''' which keeps a failed log write from throwing back into the many Catch blocks that call this
    ''' method.
    ''' </summary>
    Public Sub WriteErrorLogFile(ByVal strMsg As String, ByVal strSection As String)
        Dim objWriter As Xml.XmlWriter
        Try
            If Not Directory.Exists(strStartupPath & "\ERRORLOG\") Then
                Directory.CreateDirectory(strStartupPath & "\ERRORLOG\")
            End If

            Dim docLogfile As XDocument
            ' The yyyyMMdd stamp gives one file per day; the skeleton is written only when today's
            ' file is missing.
            If Not File.Exists(strStartupPath + "\ERRORLOG\" + "\ErrorLogFile_" + DateTime.Now.ToString("yyyyMMdd") + ".xml") Then

                Dim settings As New XmlWriterSettings()
                settings.Indent = True
                ' Create is a shared method reached through the variable, so the Nothing it holds
                ' at this point does not matter.
                objWriter = objWriter.Create(strStartupPath + "\ERRORLOG\" + "\ErrorLogFile_" + DateTime.Now.ToString("yyyyMMdd") + ".xml")
                With objWriter
                    .WriteStartDocument(True)
                    .WriteStartElement("ErrorLog")
                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
            End If

            docLogfile = XDocument.Load(strStartupPath & "\ERRORLOG\" & "\ErrorLogFile_" & DateTime.Now.ToString("yyyyMMdd") & ".xml")
            Dim elm As New XElement("ErrorLogFile")
            ' TranslateDateTime gives the unpadded timestamp text used in every entry.
            elm.Add(New XElement("LogDateTime", TranslateDateTime(Now)))
            elm.Add(New XElement("Section", strSection))
            elm.Add(New XElement("Error", strMsg))
            docLogfile.Root.Add(elm)
            docLogfile.Save(strStartupPath & "\ERRORLOG\" & "\ErrorLogFile_" & DateTime.Now.ToString("yyyyMMdd") & ".xml")

            ' Only the file from exactly seven days ago is deleted, so a day with no entries
            ' leaves its week-old file in place.
            If File.Exists(strStartupPath + "\ERRORLOG\" + "\ErrorLogFile_" + Now.AddDays(-7).ToString("yyyyMMdd") + ".xml") Then
                File.Delete(strStartupPath + "\ERRORLOG\" + "\ErrorLogFile_" + Now.AddDays(-7).ToString("yyyyMMdd") + ".xml")
            End If

        Catch ex As Exception
        Finally
            If Not objWriter Is Nothing Then
                objWriter.Dispose()
                objWriter.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same mechanism as WriteErrorLogFile, used for status messages. Each daily file under
    ''' LogFileStatus has a root also named ErrorLog, and each entry is a LogFileStatus element with
    ''' LogDateTime, Section and MSG. Files are pruned at seven days and errors are swallowed.
    ''' </summary>
    Public Sub WriteLogFileStatus(ByVal strMsg As String, ByVal strSection As String)
        Dim objWriter As Xml.XmlWriter
        Try
            If Not Directory.Exists(strStartupPath & "\LogFileStatus\") Then
                Directory.CreateDirectory(strStartupPath & "\LogFileStatus\")
            End If

            Dim docLogfile As XDocument
            If Not File.Exists(strStartupPath + "\LogFileStatus\" + "\LogFileStatus_" + DateTime.Now.ToString("yyyyMMdd") + ".xml") Then

                Dim settings As New XmlWriterSettings()
                settings.Indent = True
                objWriter = objWriter.Create(strStartupPath + "\LogFileStatus\" + "\LogFileStatus_" + DateTime.Now.ToString("yyyyMMdd") + ".xml")
                With objWriter
                    .WriteStartDocument(True)
                    .WriteStartElement("ErrorLog")
                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
            End If

            docLogfile = XDocument.Load(strStartupPath & "\LogFileStatus\" & "\LogFileStatus_" & DateTime.Now.ToString("yyyyMMdd") & ".xml")
            Dim elm As New XElement("LogFileStatus")
            elm.Add(New XElement("LogDateTime", TranslateDateTime(Now)))
            elm.Add(New XElement("Section", strSection))
            elm.Add(New XElement("MSG", strMsg))
            docLogfile.Root.Add(elm)
            docLogfile.Save(strStartupPath & "\LogFileStatus\" & "\LogFileStatus_" & DateTime.Now.ToString("yyyyMMdd") & ".xml")

            If File.Exists(strStartupPath + "\LogFileStatus\" + "\LogFileStatus_" + Now.AddDays(-7).ToString("yyyyMMdd") + ".xml") Then
                File.Delete(strStartupPath + "\LogFileStatus\" + "\LogFileStatus_" + Now.AddDays(-7).ToString("yyyyMMdd") + ".xml")
            End If

        Catch ex As Exception
        Finally
            If Not objWriter Is Nothing Then
                objWriter.Dispose()
                objWriter.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the real-time file for the equipment in the first row of myDataSet's first table,
    ''' replacing any earlier one. Each row of that table becomes an Equipment element with empty
    ''' EquipmentMasterId and EquipmentMasterParameterId, and both values are set to encrypted
    ''' "0.0". Returns an empty string on success or the exception message; an empty table fails at
    ''' Rows(0) and returns that message.
    ''' </summary>
    Public Function CreateRealTimeXml(ByVal myDataSet As DataSet) As String
        Dim strErr As String = String.Empty
        Dim objWriter As Xml.XmlWriter
        Try
            If Directory.Exists(strStartupPath & "\REALTIME\") Then
                If File.Exists(strStartupPath & "\REALTIME\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RealTime.xml") = True Then
                    File.Delete(strStartupPath & "\REALTIME\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RealTime.xml")
                End If
            Else
                Directory.CreateDirectory(strStartupPath & "\REALTIME\")
            End If
            Dim settings As New XmlWriterSettings()
            settings.Indent = True
            ' Records the target path in the error log under section Real Time XML before writing.
            WriteErrorLogFile(strStartupPath & "\REALTIME\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RealTime.xml", "Real Time XML")
            objWriter = Xml.XmlWriter.Create(strStartupPath & "\REALTIME\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RealTime.xml")
            With objWriter
                .WriteStartDocument(True)
                .WriteStartElement("RealTime")
                For i = 0 To myDataSet.Tables(0).Rows.Count - 1
                    ' A failure inside one row is logged and the loop moves on to the next row.
                    Try
                        .WriteStartElement("Equipment")
                        .WriteStartElement("EquipmentMasterId")
                        .WriteEndElement()
                        .WriteStartElement("EquipmentMasterParameterId")
                        .WriteEndElement()
                        .WriteElementString("ParameterOldValue", clsCryptography.Encrypt("0.0"))
                        .WriteElementString("ParameterLastValue", clsCryptography.Encrypt("0.0"))
                        .WriteEndElement()
                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "Looping:RealTime")
                    End Try
                Next
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
        Catch ex As Exception
            strErr = ex.Message
            WriteErrorLogFile(ex.ToString, "RealTime")
        Finally


        End Try
        Return strErr
    End Function

    ''' <summary>
    ''' Read through the runtime-compiled proxy; Nothing when the reply is empty or anything fails.
    ''' </summary>
    Public Function ReadXML(ByVal EquipmentMasterId As String) As DataSet
        Try
            Dim MethodArgus(0) As String
            MethodArgus(0) = EquipmentMasterId
            ReadXML = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "ReadXML", MethodArgus,)
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ReadXML")
        End Try
    End Function

    ''' <summary>
    ''' Action "W": the server reply is dropped and Nothing is returned.
    ''' </summary>
    Public Function DeleteServerXMLFile(ByVal EquipmentMasterId As String) As DataSet
        Try
            Dim MethodArgus(0) As String
            MethodArgus(0) = EquipmentMasterId
            DeleteServerXMLFile = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "DeleteServerXMLFile", MethodArgus, "W")
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "DeleteServerXMLFile")
        End Try
    End Function

    ''' <summary>
    ''' The DataSet is the single argument; a DataSet array is accepted where Object() is expected
    ''' through array covariance.
    ''' </summary>
    Public Function ServerServiceXML(ByVal myDataSet As DataSet) As DataSet
        Try
            Dim MethodArgus(0) As DataSet
            MethodArgus(0) = myDataSet
            ServerServiceXML = CallToWebService(strWebServiceURL + "/" + strWebServiceName, "EquipmentWebService", "ServiceXML", MethodArgus, "W")

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "ServerServiceXml")
        End Try
    End Function

    ''' <summary>
    ''' Creates the DATALOG folder if it is missing; no file is written.
    ''' </summary>
    Public Function CreateDataLogXml(ByVal myDataSet As DataSet)
        Dim settings As New Xml.XmlWriterSettings()
        Try
            If Not Directory.Exists(strStartupPath & "\DATALOG\") Then
                Directory.CreateDirectory(strStartupPath & "\DATALOG\")
            End If

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "DataLogXmlCreation")
        End Try

    End Function

    ''' <summary>
    ''' Creates the ALARMLOG folder if it is missing; no file is written.
    ''' </summary>
    Public Function CreateAlarmLogXml(ByVal myDataSet As DataSet)
        Try
            If Not Directory.Exists(strStartupPath & "\ALARMLOG\") Then
                Directory.CreateDirectory(strStartupPath & "\ALARMLOG\")
            End If

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "AlarmLogXmlCreation")
        End Try

    End Function

    ''' <summary>
    ''' Rebuilds the I/O status file for the equipment in myDataSet's first row, with one Equipment
    ''' element per row of IOStatusDataSet. Each element carries that row's IOStatusId and its
    ''' IODefaultValue, encrypted into both OldIOValue and LastIOValue, so the entries start with no
    ''' pending change. EquipmentMasterId is left empty; WriteToXmlIOStatus sets that column on the
    ''' rows it updates. Returns "" or the exception message.
    ''' </summary>
    Public Function CreateIOStatusXml(ByVal myDataSet As DataSet, ByVal IOStatusDataSet As DataSet) As String
        Dim strErr As String = String.Empty
        Dim objWriter As Xml.XmlWriter
        Try
            If Directory.Exists(strStartupPath & "\IOSTATUS\") Then
                If File.Exists(strStartupPath & "\IOSTATUS\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_IOStatus.xml") = True Then
                    File.Delete(strStartupPath & "\IOSTATUS\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_IOStatus.xml")
                End If
            Else
                Directory.CreateDirectory(strStartupPath & "\IOSTATUS\")
            End If

            Dim settings As New Xml.XmlWriterSettings()
            settings.Indent = True
            objWriter = Xml.XmlWriter.Create(strStartupPath & "\IOSTATUS\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_IOStatus.xml")
            With objWriter
                .WriteStartDocument(True)
                .WriteStartElement("IOStatus")
                For i = 0 To IOStatusDataSet.Tables(0).Rows.Count - 1
                    Try
                        .WriteStartElement("Equipment")
                        .WriteStartElement("EquipmentMasterId")
                        .WriteEndElement()

                        ' Column values are Objects converted to text here; a conversion failure
                        ' in a row is logged and the loop continues.
                        .WriteElementString("IOStatusId", IOStatusDataSet.Tables(0).Rows(i).Item("IOStatusId"))
                        .WriteElementString("OldIOValue", clsCryptography.Encrypt(IOStatusDataSet.Tables(0).Rows(i).Item("IODefaultValue")))
                        .WriteElementString("LastIOValue", clsCryptography.Encrypt(IOStatusDataSet.Tables(0).Rows(i).Item("IODefaultValue")))
                        .WriteEndElement()
                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "Looping:CreateIOStatus")
                    End Try
                Next
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
        Catch ex As Exception
            strErr = ex.Message
            WriteErrorLogFile(ex.ToString, "CreateIOStatus")
        End Try
        Return strErr
    End Function

    ''' <summary>
    ''' Rebuilds the running-hours file for the equipment in myDataSet's first row with exactly six
    ''' Equipment entries (i = 0 to 5). Each has empty ids, OldValue and LastValue set to encrypted
    ''' "OFF", and RunHours set to encrypted "0". When these rows are loaded and passed to
    ''' WriteToXmlRunningHours, which picks a row by index, that index must be 0 to 5.
    ''' </summary>
    Public Function CreateRunningHoursXml(ByVal myDataSet As DataSet) As String
        Dim strErr As String = String.Empty
        Dim objWriter As Xml.XmlWriter
        Dim i As Integer = Nothing
        Try
            If Directory.Exists(strStartupPath & "\RUNNINGHOURS\") Then
                If File.Exists(strStartupPath & "\RUNNINGHOURS\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RUNNINGHOURS.xml") = True Then
                    File.Delete(strStartupPath & "\RUNNINGHOURS\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RUNNINGHOURS.xml")
                End If
            Else
                Directory.CreateDirectory(strStartupPath & "\RUNNINGHOURS\")
            End If


            Dim settings As New Xml.XmlWriterSettings()
            settings.Indent = True
            objWriter = Xml.XmlWriter.Create(strStartupPath & "\RUNNINGHOURS\" & myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId").ToString & "_RUNNINGHOURS.xml")
            With objWriter
                .WriteStartDocument(True)
                .WriteStartElement("RunningHours")

                For i = 0 To 5
                    Try
                        .WriteStartElement("Equipment")
                        .WriteStartElement("EquipmentMasterId")
                        .WriteEndElement()
                        .WriteStartElement("ComponentRunningHoursId")
                        .WriteEndElement()
                        .WriteElementString("OldValue", clsCryptography.Encrypt("OFF"))
                        .WriteElementString("LastValue", clsCryptography.Encrypt("OFF"))
                        .WriteElementString("RunHours", clsCryptography.Encrypt("0"))
                        .WriteEndElement()
                    Catch ex As Exception
                        WriteErrorLogFile(ex.ToString, "Looping:CreateRunningHours")
                    End Try
                Next
                .WriteEndElement()
                .WriteEndDocument()
                .Close()
            End With
        Catch ex As Exception
            strErr = ex.Message
            WriteErrorLogFile(ex.ToString, "CreateRunningHours")
        End Try
        Return strErr
    End Function

    ''' <summary>
    ''' Updates every row whose IOStatusId matches, keeping a one-step history in OldIOValue and
    ''' LastIOValue. Both are stored encrypted, so the new value is encrypted before comparing.
    ''' Trace with stored ON, then OFF twice: the first OFF moves encrypted ON into Old and
    ''' encrypted OFF into Last; the second finds Last unchanged and copies it into Old; later OFFs
    ''' change nothing. Old differs from Last only on the update right after a change.
    ''' </summary>
    Public Function WriteToXmlIOStatus(ByVal xmlDataset As DataSet, ByVal myDataSet As DataSet, ByVal i As Integer, ByVal IOStatusId As Integer, ByVal IOStatusValue As String) As DataSet
        For i = 0 To xmlDataset.Tables(0).Rows.Count - 1
            Try
                If xmlDataset.Tables(0).Rows(i).Item("IOStatusId") = IOStatusId Then
                    xmlDataset.Tables(0).Rows(i).Item("EquipmentMasterId") = myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId")
                    xmlDataset.Tables(0).Rows(i).Item("IOStatusId") = IOStatusId
                    If xmlDataset.Tables(0).Rows(i).Item("LastIOValue") <> clsCryptography.Encrypt(IOStatusValue) Then
                        xmlDataset.Tables(0).Rows(i).Item("OldIOValue") = xmlDataset.Tables(0).Rows(i).Item("LastIOValue")
                        xmlDataset.Tables(0).Rows(i).Item("LastIOValue") = clsCryptography.Encrypt(IOStatusValue)
                    ElseIf xmlDataset.Tables(0).Rows(i).Item("OldIOValue") <> xmlDataset.Tables(0).Rows(i).Item("LastIOValue") Then
                        xmlDataset.Tables(0).Rows(i).Item("OldIOValue") = xmlDataset.Tables(0).Rows(i).Item("LastIOValue")
                    End If
                End If
            Catch ex As Exception
                WriteErrorLogFile(ex.ToString, "WriteToXmlIOStatus")
            End Try
        Next
        Return xmlDataset
    End Function

    ''' <summary>
    ''' Same one-step history for the running-hours row at index i; a change is detected when either
    ''' the stored value or the run-hours count differs. EquipmentMasterId and
    ''' ComponentRunningHoursId (taken from IOStatusId) are set on that row whether or not anything
    ''' changed. If i is out of range or a column is missing, the error is logged and Nothing is
    ''' returned.
    ''' </summary>
    Public Function WriteToXmlRunningHours(ByVal xmlDataset As DataSet, ByVal myDataSet As DataSet, ByVal i As Integer, ByVal IOStatusId As Integer, ByVal RunningHrsValue As String, ByVal RunHours As String) As DataSet
        Try
            xmlDataset.Tables(0).Rows(i).Item("EquipmentMasterId") = myDataSet.Tables(0).Rows(0).Item("EquipmentMasterId")
            xmlDataset.Tables(0).Rows(i).Item("ComponentRunningHoursId") = IOStatusId
            If xmlDataset.Tables(0).Rows(i).Item("LastValue") <> clsCryptography.Encrypt(RunningHrsValue) Or xmlDataset.Tables(0).Rows(i).Item("RunHours") <> clsCryptography.Encrypt(RunHours) Then
                xmlDataset.Tables(0).Rows(i).Item("OldValue") = xmlDataset.Tables(0).Rows(i).Item("LastValue")
                xmlDataset.Tables(0).Rows(i).Item("LastValue") = clsCryptography.Encrypt(RunningHrsValue)
                xmlDataset.Tables(0).Rows(i).Item("RunHours") = clsCryptography.Encrypt(RunHours)
            ElseIf xmlDataset.Tables(0).Rows(i).Item("OldValue") <> xmlDataset.Tables(0).Rows(i).Item("LastValue") Then
                xmlDataset.Tables(0).Rows(i).Item("OldValue") = xmlDataset.Tables(0).Rows(i).Item("LastValue")
            End If
            Return xmlDataset
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "WriteToXmlRunningHours")
        End Try
    End Function

    ''' <summary>
    ''' On the first run, stores Security.FingerPrint.Value as the encrypted soft key and stops.
    ''' Later runs send the decrypted soft key to the service; when it returns a key, that key is
    ''' compared with one derived from the first five hyphen-free fingerprint characters. A match
    ''' sets blnActivationValid and, if the service confirms, writes the encrypted key to
    ''' Activation.xml. A mismatch reports "0" and leaves the file unchanged. Any failure is logged.
    ''' </summary>
    Public Sub CheckActivation()
        Dim objWriter As Xml.XmlWriter
        Try
            ' A missing file is created with empty SoftKey and ActivationKey elements, so the read
            ' below finds one row to work on.
            If Not File.Exists(strStartupPath & "\Activation.xml") Then
                Dim settings As New Xml.XmlWriterSettings()
                settings.Indent = True
                objWriter = Xml.XmlWriter.Create(strStartupPath & "\Activation.xml")
                With objWriter
                    .WriteStartDocument(True)
                    .WriteStartElement("Activation")
                    .WriteStartElement("SoftKey")
                    .WriteEndElement()
                    .WriteStartElement("ActivationKey")
                    .WriteEndElement()

                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
                WriteErrorLogFile("ActivationFile Create", "XmlCreation:CheckActivation")
            End If

            ActivationXmlDataSet = New DataSet
            ActivationXmlDataSet.ReadXml(strStartupPath & "\Activation.xml")

            ' ToString turns both an empty element value and DBNull into String.Empty, so a
            ' freshly created file takes this branch.
            If ActivationXmlDataSet.Tables(0).Rows(0).Item("SoftKey").ToString = String.Empty Then
                strSoftKey = Security.FingerPrint.Value.ToString
                ActivationXmlDataSet.Tables(0).Rows(0).Item("SoftKey") = clsCryptography.Encrypt(strSoftKey)
                ActivationXmlDataSet.WriteXml(strStartupPath + "\Activation.xml")
            Else


                ' A failed service call returns Nothing, and the Tables access below then throws
                ' into the outer Catch.
                ActivationDataSet = GetActivationKey(strCompanyId, clsCryptography.Decrypt(ActivationXmlDataSet.Tables(0).Rows(0).Item("SoftKey").ToString))
                If ActivationDataSet.Tables(0).Rows(0).Item("ActivationKey").ToString <> String.Empty Then
                    strActivationMacAddress = Replace(Security.FingerPrint.Value.ToString, "-", "")
                    ' CConvert.FromBase36 and SerialFromKey turn the first five characters into
                    ' the text that must equal the service's ActivationKey exactly.
                    strActivationMacAddress = CConvert.SerialFromKey(CConvert.FromBase36(strActivationMacAddress.Substring(0, 5)))
                    If strActivationMacAddress = ActivationDataSet.Tables(0).Rows(0).Item("ActivationKey").ToString Then
                        ' This method only ever sets blnActivationValid True; a mismatch does not
                        ' clear it.
                        blnActivationValid = True
                        ActivationXmlDataSet.Tables(0).Rows(0).Item("ActivationKey") = clsCryptography.Encrypt(strActivationMacAddress)

                        ActivationStatusDataSet = GetActivationKeyDeatils(strCompanyId, "1")
                        If Not ActivationStatusDataSet Is Nothing Then
                            ' This condition makes a second GetActivationKeyDeatils call; the file
                            ' is written only when that reply's first-row ActivationKey is "1".
                            If GetActivationKeyDeatils(strCompanyId, "1").Tables(0).Rows(0).Item("ActivationKey") = "1" Then
                                ActivationXmlDataSet.WriteXml(strStartupPath & "\Activation.xml")
                            End If
                        End If
                    Else

                        ' The key is cleared only in memory; the file is not rewritten on this
                        ' path.
                        ActivationXmlDataSet.Tables(0).Rows(0).Item("ActivationKey") = String.Empty
                        GetActivationKeyDeatils(strCompanyId, "0")
                        Exit Sub
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "CheckActivation")
        Finally
            If Not objWriter Is Nothing Then
                objWriter.Dispose()
                objWriter.Close()
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Busy-waits interval milliseconds, timed by a Stopwatch, while pumping Windows messages so a
    ''' form stays responsive. DoEvents can run other event handlers, including ones that call back
    ''' into this code, before the wait ends. Zero or a negative interval returns at once.
    ''' </summary>
    Public Sub WaitDelay(ByVal interval As Integer)
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds < interval
            Application.DoEvents()
        Loop
        sw.Stop()
    End Sub

    ''' <summary>
    ''' Waits dblSecs seconds by the wall clock, pumping messages like WaitDelay. Because Now is
    ''' used, a change to the system clock moves the end of the wait. The added 1 / 86400 second is
    ''' about 11.6 microseconds.
    ''' </summary>
    Public Sub Delay(ByVal dblSecs As Double)
        Const SECS_PER_DAY As Integer = 86400
        Dim dblWaitTil As Date
        Now.AddSeconds(1 / SECS_PER_DAY)
        dblWaitTil = Now.AddSeconds(1 / SECS_PER_DAY).AddSeconds(dblSecs)
        Do Until Now > dblWaitTil
            Application.DoEvents()
        Loop
    End Sub

    ''' <summary>
    ''' Sets one field of this equipment's entry in the company's system diagnosis file and writes
    ''' the whole file back, once per matching row. The column is found by name ignoring case. If
    ''' the file is missing nothing happens; every error is swallowed and the function returns
    ''' Nothing.
    ''' </summary>
    Public Function UpdateSystemDiagnosis(ByVal TagName As String, ByVal Value As String, ByVal strEquipmentMasterId As String)
        Dim settings As New XmlWriterSettings
        Dim xmlDocSystemDiagnosis As XmlDocument
        Dim myDataSet As DataSet = Nothing
        Try
            If File.Exists(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml") = True Then
                myDataSet = New DataSet
                myDataSet.ReadXml(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml")
                For i = 0 To myDataSet.Tables(0).Rows.Count - 1
                    Try
                        If myDataSet.Tables(0).Rows(i).Item("EquipmentMasterId") = strEquipmentMasterId Then

                            For j = 0 To myDataSet.Tables(0).Columns.Count - 1
                                Try
                                    If String.Equals(myDataSet.Tables(0).Columns(j).ColumnName, TagName, StringComparison.OrdinalIgnoreCase) Then

                                        myDataSet.Tables(0).Rows(i).Item(TagName) = Value
                                        myDataSet.WriteXml(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml")

                                    End If
                                Catch ex As Exception

                                End Try
                            Next
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If

        Catch ex As Exception
        Finally
            If Not myDataSet Is Nothing Then
                myDataSet.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same update for EquipmentWrite.xml, except that the column name must match TagName exactly,
    ''' including case.
    ''' </summary>
    Public Function UpdateLocalEquipmentWrite(ByVal TagName As String, ByVal Value As String, ByVal strEquipmentMasterId As String)
        Dim settings As New XmlWriterSettings
        Dim xmlDocSystemDiagnosis As XmlDocument
        Dim myDataSet As DataSet = Nothing
        Try
            If File.Exists(strStartupPath & "\EquipmentWrite\" & "EquipmentWrite.xml") = True Then
                myDataSet = New DataSet
                myDataSet.ReadXml(strStartupPath & "\EquipmentWrite\" & "EquipmentWrite.xml")
                For i = 0 To myDataSet.Tables(0).Rows.Count - 1
                    Try
                        If myDataSet.Tables(0).Rows(i).Item("EquipmentMasterId") = strEquipmentMasterId Then

                            For j = 0 To myDataSet.Tables(0).Columns.Count - 1
                                Try
                                    If myDataSet.Tables(0).Columns(j).ColumnName = TagName Then

                                        myDataSet.Tables(0).Rows(i).Item(TagName) = Value

                                        myDataSet.WriteXml(strStartupPath & "\EquipmentWrite\" & "EquipmentWrite.xml")
                                    End If
                                Catch ex As Exception

                                End Try
                            Next
                        End If
                    Catch ex As Exception

                    End Try
                Next
            End If

        Catch ex As Exception
        Finally
            If Not myDataSet Is Nothing Then
                myDataSet.Dispose()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Appends one ParameterValue record (id, name, value) to ParameterValue.xml; a missing file is
    ''' created with that record as its first child. Existing records for the same id and name are
    ''' never replaced, so the file keeps every update in call order. Errors are swallowed.
    ''' </summary>
    Public Sub UpdateParameterValue(ByVal Id As String, ByVal ParameterName As String, ByVal Value As String)
        Dim xmlDoc As XmlDocument
        Dim Xmlnode As XmlNode
        Dim Xmlnode1 As XmlNode
        Dim Xmlnode2 As XmlNode
        Dim Xmlnode3 As XmlNode

        Dim settings As New Xml.XmlWriterSettings
        Dim objWriter As Xml.XmlWriter
        Try
            If Not Directory.Exists(strStartupPath & "\ParameterValue\") Then
                Directory.CreateDirectory(strStartupPath & "\ParameterValue\")
            End If

            If Not File.Exists(strStartupPath & "\ParameterValue\" & "ParameterValue.xml") Then
                settings.Indent = True
                objWriter = Xml.XmlWriter.Create(strStartupPath & "\ParameterValue\" & "ParameterValue.xml")
                With objWriter
                    .WriteStartDocument(True)
                    .WriteStartElement("ParameterValue")
                    .WriteStartElement("ParameterValue")
                    .WriteElementString("EquipmentMasterId", Id)
                    .WriteElementString("ParameterName", ParameterName)
                    .WriteElementString("Value", Value)
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
            Else
                xmlDoc = New XmlDocument
                xmlDoc.Load(strStartupPath & "\ParameterValue\" & "ParameterValue.xml")

                Xmlnode = xmlDoc.CreateNode(XmlNodeType.Element, "ParameterValue", Nothing)

                Xmlnode1 = xmlDoc.CreateElement("EquipmentMasterId")
                Xmlnode1.InnerText = Id
                Xmlnode2 = xmlDoc.CreateElement("ParameterName")
                Xmlnode2.InnerText = ParameterName

                Xmlnode3 = xmlDoc.CreateElement("Value")
                Xmlnode3.InnerText = Value

                Xmlnode.AppendChild(Xmlnode1)
                Xmlnode.AppendChild(Xmlnode2)
                Xmlnode.AppendChild(Xmlnode3)

                xmlDoc.DocumentElement.AppendChild(Xmlnode)
                xmlDoc.Save(strStartupPath & "\ParameterValue\" & "ParameterValue.xml")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Ensures the company's system diagnosis file has an EquipmentStatus entry for this equipment,
    ''' with id, name and company code filled and every status field empty for UpdateSystemDiagnosis
    ''' to fill later. A newly created file already holds this equipment's entry, so the Select
    ''' below finds it and nothing is appended twice.
    ''' </summary>
    Public Sub CreateSystemDiagnosis(ByVal myLocalDataRow As DataRow)
        Dim xmlDoc As XmlDocument
        Dim Xmlnode As XmlNode
        Dim Xmlnode1 As XmlNode
        Dim Xmlnode2 As XmlNode
        Dim Xmlnode3 As XmlNode
        Dim Xmlnode4 As XmlNode
        Dim Xmlnode5 As XmlNode
        Dim Xmlnode6 As XmlNode
        Dim Xmlnode7 As XmlNode
        Dim Xmlnode8 As XmlNode
        Dim Xmlnode9 As XmlNode
        Dim Xmlnode10 As XmlNode
        Dim Xmlnode11 As XmlNode
        Dim settings As New Xml.XmlWriterSettings
        Dim objWriter As Xml.XmlWriter
        Try
            If Not Directory.Exists(strStartupPath & "\SYSTEM_DIAGNOSIS\") Then
                Directory.CreateDirectory(strStartupPath & "\SYSTEM_DIAGNOSIS\")
            End If

            If Not File.Exists(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml") Then
                settings.Indent = True
                objWriter = Xml.XmlWriter.Create(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml")
                With objWriter
                    .WriteStartDocument(True)
                    .WriteStartElement("EquipmentStatus")
                    .WriteStartElement("EquipmentStatus")

                    .WriteElementString("EquipmentMasterId", myLocalDataRow.Item("EquipmentMasterId"))
                    .WriteElementString("EquipmentName", myLocalDataRow.Item("EquipmentName"))
                    .WriteStartElement("StatusOnline")
                    .WriteEndElement()
                    .WriteStartElement("ServiceStatus")
                    .WriteEndElement()
                    .WriteStartElement("LogStatus")
                    .WriteEndElement()
                    .WriteStartElement("AlarmLogsStatus")
                    .WriteEndElement()
                    .WriteStartElement("RealTime")
                    .WriteEndElement()
                    .WriteStartElement("BioMetric")
                    .WriteEndElement()

                    .WriteElementString("CompanyCode", strCompanyId)

                    .WriteStartElement("MSMQStatus")
                    .WriteEndElement()

                    .WriteStartElement("LastLogDateTime")
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndElement()
                    .WriteEndDocument()
                    .Close()
                End With
            End If

            Dim myDataSet As New DataSet
            myDataSet.ReadXml(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml")
            ' The id goes into the filter unquoted, so it must be numeric; text would be parsed as
            ' an expression, and the resulting error is logged.
            Dim myDataRows As DataRow() = myDataSet.Tables(0).Select("EquipmentMasterId=" & myLocalDataRow.Item("EquipmentMasterId"))

            If myDataRows.Length = 0 Then
                xmlDoc = New XmlDocument
                xmlDoc.Load(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml")
                ' Child elements use the same names and order as the skeleton above, so every
                ' entry reads back with the same columns.
                Xmlnode = xmlDoc.CreateNode(XmlNodeType.Element, "EquipmentStatus", Nothing)
                Xmlnode1 = xmlDoc.CreateElement("EquipmentMasterId")
                Xmlnode1.InnerText = myLocalDataRow.Item("EquipmentMasterId")
                Xmlnode2 = xmlDoc.CreateElement("EquipmentName")
                Xmlnode2.InnerText = myLocalDataRow.Item("EquipmentName")
                Xmlnode3 = xmlDoc.CreateElement("StatusOnline")
                Xmlnode4 = xmlDoc.CreateElement("ServiceStatus")
                Xmlnode5 = xmlDoc.CreateElement("LogStatus")
                Xmlnode6 = xmlDoc.CreateElement("AlarmLogsStatus")
                Xmlnode7 = xmlDoc.CreateElement("RealTime")
                Xmlnode8 = xmlDoc.CreateElement("BioMetric")
                Xmlnode9 = xmlDoc.CreateElement("CompanyCode")
                Xmlnode9.InnerText = strCompanyId
                Xmlnode10 = xmlDoc.CreateElement("MSMQStatus")
                Xmlnode11 = xmlDoc.CreateElement("LastLogDateTime")
                Xmlnode.AppendChild(Xmlnode1)
                Xmlnode.AppendChild(Xmlnode2)
                Xmlnode.AppendChild(Xmlnode3)
                Xmlnode.AppendChild(Xmlnode4)
                Xmlnode.AppendChild(Xmlnode5)
                Xmlnode.AppendChild(Xmlnode6)
                Xmlnode.AppendChild(Xmlnode7)
                Xmlnode.AppendChild(Xmlnode8)
                Xmlnode.AppendChild(Xmlnode9)
                Xmlnode.AppendChild(Xmlnode10)
                Xmlnode.AppendChild(Xmlnode11)

                xmlDoc.DocumentElement.AppendChild(Xmlnode)
                xmlDoc.Save(strStartupPath & "\SYSTEM_DIAGNOSIS\" & "SystemDiagnosis_" & strCompanyId & ".xml")
            End If

        Catch ex As Exception
            WriteErrorLogFile(ex.ToString, "CreateSystemDiagnosis")
        End Try
    End Sub


End Module
