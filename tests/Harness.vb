Imports System.Diagnostics
Imports System.Linq
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' One installed product for the whole run: Update I writes the settings into the registry
''' folder that tests/run gives this process (MONO_REGISTRY_PATH), beside the event log folder.
''' </summary>
Public Class Harness

    Public Shared ReadOnly BinDir As String = Path.GetDirectoryName(GetType(Harness).Assembly.Location)
    Public Shared ReadOnly Root As String = NewDir()
    Public Shared ReadOnly RegDir As String = Environment.GetEnvironmentVariable("MONO_REGISTRY_PATH")
    Public Shared ReadOnly EvDir As String = Mid(Environment.GetEnvironmentVariable("MONO_EVENTLOG_TYPE"), 7)
    Public Shared ReadOnly DataPath As String = Root & "/BDSDATA\BatWatch"

    Shared Sub New()
        Install(Root, RegDir)
        Directory.CreateDirectory(DataPath & "\ActionIDs")
        Directory.CreateDirectory(DataPath & "\Deadlines")
    End Sub

    Public Shared Sub Init()
    End Sub

    Public Shared Function NewDir() As String
        Dim d As String = Path.Combine(Path.GetTempPath(), "bw" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(d)
        Return d
    End Function

    Public Shared Sub Install(ByVal inVolume As String, ByVal inRegDir As String, Optional ByVal inRel As String = "1.0")
        Dim r = Run("Update.exe", "I " & inRel & " BatWatch QUAVABEX [" & inVolume & "/] 0", inRegDir)
        Assert.Equal(0, r.Code)
    End Sub

    ''' <summary>Runs one of the programs under mono as a user does, and waits for it.</summary>
    Public Shared Function Run(ByVal inExe As String, ByVal inArgs As String, _
                               Optional ByVal inRegDir As String = Nothing, _
                               Optional ByVal inStdIn As String = Nothing) As (Code As Integer, Out As String, Err As String)
        Dim p As Process = Start(inExe, inArgs, inRegDir)
        If inStdIn IsNot Nothing Then p.StandardInput.Write(inStdIn)
        p.StandardInput.Close()
        Dim errTask = p.StandardError.ReadToEndAsync()
        Dim outText As String = p.StandardOutput.ReadToEnd()
        p.WaitForExit()
        Return (p.ExitCode, outText, errTask.Result)
    End Function

    Public Shared Function Start(ByVal inExe As String, ByVal inArgs As String, _
                                 Optional ByVal inRegDir As String = Nothing) As Process
        Dim psi As New ProcessStartInfo("mono", """" & Path.Combine(BinDir, inExe) & """ " & inArgs)
        psi.UseShellExecute = False
        psi.RedirectStandardInput = True
        psi.RedirectStandardOutput = True
        psi.RedirectStandardError = True
        psi.EnvironmentVariables("MONO_REGISTRY_PATH") = If(inRegDir, RegDir)
        Return Process.Start(psi)
    End Function

    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>Waits until a server on inPort takes a connection and answers with inGreeting, or
    ''' 30 seconds pass.</summary>
    Public Shared Sub WaitServer(ByVal inPort As Integer, ByVal inGreeting As String)
        For i As Integer = 1 To 300
            Try
                Using c As New TcpClient("127.0.0.1", inPort)
                    If inGreeting = "" Then Return
                    If New StreamReader(c.GetStream()).ReadLine().StartsWith(inGreeting) Then Return
                End Using
            Catch ex As Exception
            End Try
            Thread.Sleep(100)
        Next
    End Sub

    ''' <summary>Starts Debian's aiosmtpd on inPort, keeping each message it receives in the
    ''' maildir inDir.</summary>
    Public Shared Function StartSmtp(ByVal inPort As Integer, ByVal inDir As String) As Process
        Dim p As Process = Process.Start(New ProcessStartInfo("/usr/bin/python3", _
            "-m aiosmtpd -n -l 127.0.0.1:" & inPort & " -c aiosmtpd.handlers.Mailbox " & inDir) With {.UseShellExecute = False})
        WaitServer(inPort, "220")
        Return p
    End Function

    ''' <summary>The messages in the maildir, waiting up to 30 seconds for inCount of them.</summary>
    Public Shared Function Mails(ByVal inDir As String, Optional ByVal inCount As Integer = 1) As String()
        Dim f() As String = {}
        For i As Integer = 1 To 300
            If Directory.Exists(inDir & "/new") Then f = Directory.GetFiles(inDir & "/new")
            If f.Length >= inCount Then Exit For
            Thread.Sleep(100)
        Next
        Return f.Select(Function(x) File.ReadAllText(x)).ToArray()
    End Function

    ''' <summary>The text of every event log entry of inSource in inLog.</summary>
    Public Shared Function Events(ByVal inLog As String, ByVal inSource As String) As String
        Dim d As String = Path.Combine(EvDir, inLog)
        If Not Directory.Exists(d) Then Return ""
        Return String.Join(vbLf, Directory.GetFiles(d).Select(Function(x) File.ReadAllText(x)) _
            .Where(Function(x) x.Contains("Source: " & inSource & vbLf)))
    End Function

    Public Shared Function WaitFor(ByVal inTest As Func(Of Boolean)) As Boolean
        For i As Integer = 1 To 300
            If inTest() Then Return True
            Thread.Sleep(100)
        Next
        Return False
    End Function

End Class
