Imports System.Net.Sockets
Imports System.Threading

' The fixtures share the site's port and the stand-ins' ports: the test classes run one by one.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Starts the programs the tests run against (the site, the stand-ins) and waits until they answer.
''' </summary>
Public Module TestProcesses
    Public ReadOnly RepositoryRoot As String = FindRoot()

    Private Function FindRoot() As String
        Dim strFolder As String = AppDomain.CurrentDomain.BaseDirectory
        Do Until Directory.Exists(Path.Combine(strFolder, "stubs"))
            strFolder = Path.GetDirectoryName(strFolder.TrimEnd("/"c))
        Loop
        Return strFolder
    End Function

    Public Function PortAnswers(ByVal intPort As Integer) As Boolean
        Try
            Using New TcpClient("127.0.0.1", intPort)
                Return True
            End Using
        Catch ex As SocketException
            Return False
        End Try
    End Function

    ''' <summary>Starts a program and waits until its port answers (or its file appears).</summary>
    Public Function StartProcess(ByVal strFile As String, ByVal strArguments As String, Optional ByVal intPort As Integer = 0, Optional ByVal strReadyFile As String = Nothing) As Process
        Dim objProcess As Process = Process.Start(New ProcessStartInfo(strFile, strArguments) With {.UseShellExecute = False})
        Dim deadline As Date = Now.AddSeconds(30)
        Do Until (intPort > 0 AndAlso PortAnswers(intPort)) OrElse (strReadyFile IsNot Nothing AndAlso (File.Exists(strReadyFile) OrElse Directory.Exists(strReadyFile))) OrElse Now > deadline
            Thread.Sleep(200)
        Loop
        Return objProcess
    End Function

    ''' <summary>The site on 127.0.0.1:8080, where the services' settings point.</summary>
    Public Function StartSite() As Process
        Dim strSite As String = Path.Combine(RepositoryRoot, "003_TalveNor", "src")
        Return StartProcess("mono", Path.Combine(strSite, "bin", "Xsp4Host.exe") & " --address 127.0.0.1 --port 8080 --root " & strSite, 8080)
    End Function

    Public Function StartStandIn(ByVal strScript As String, ByVal strArguments As String, Optional ByVal intPort As Integer = 0, Optional ByVal strReadyFile As String = Nothing) As Process
        Return StartProcess("/usr/bin/python3", Path.Combine(RepositoryRoot, "stubs", strScript) & " " & strArguments, intPort, strReadyFile)
    End Function

    ''' <summary>Waits until the condition holds or the seconds have passed; whether it holds.</summary>
    Public Function WaitFor(ByVal condition As Func(Of Boolean), ByVal intSeconds As Integer) As Boolean
        Dim deadline As Date = Now.AddSeconds(intSeconds)
        Do Until condition() OrElse Now > deadline
            Thread.Sleep(500)
        Loop
        Return condition()
    End Function

    Public Sub [Stop](ByVal objProcess As Process)
        If objProcess IsNot Nothing AndAlso Not objProcess.HasExited Then objProcess.Kill()
        If objProcess IsNot Nothing Then objProcess.WaitForExit(5000)
    End Sub
End Module

''' <summary>The site for the tests of a class.</summary>
Public Class SiteFixture
    Implements IDisposable

    Public Site As Process = StartSite()

    Public Sub Dispose() Implements IDisposable.Dispose
        [Stop](Site)
    End Sub
End Class
