Imports System.Diagnostics
Imports System.IO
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

End Class
