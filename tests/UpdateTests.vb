Imports System.IO
Imports System.Linq
Imports System.Xml.Linq
Imports Xunit

Public Class UpdateTests

    Public Sub New()
        Harness.Init()
    End Sub

    Private Shared Function ReadValues(ByVal inRegDir As String) As Dictionary(Of String, String)
        Dim f As String = Path.Combine(inRegDir, "LocalMachine/software/quavabex/batwatch/values.xml")
        Return XDocument.Load(f).Root.Elements("value").ToDictionary(Function(e) e.Attribute("name").Value, Function(e) e.Value)
    End Function

    <Fact>
    Public Sub UninstallSavesAndInstallRestoresSettings()
        Dim vol As String = Harness.NewDir()
        Dim reg As String = Path.Combine(vol, "reg")
        Harness.Install(vol, reg)
        ' A program's start begins the trial, so TempPW no longer holds its install value.
        Harness.Run("BatWatchFileChk.exe", "-?", reg)
        Dim before = ReadValues(reg)
        Assert.NotEqual("F1F2F3F4F5F6", before("TempPW"))

        Assert.Equal(0, Harness.Run("Update.exe", "U 1.0 BatWatch QUAVABEX [" & vol & "/] 0", reg).Code)
        Assert.False(File.Exists(Path.Combine(reg, "LocalMachine/software/quavabex/batwatch/values.xml")))
        Assert.True(File.Exists(vol & "/Temp/QUAVABEX BatWatch.txt"))

        Harness.Install(vol, reg, "2.0")
        Dim after = ReadValues(reg)
        Assert.Equal("2.0", after("ProductRel"))
        after("ProductRel") = before("ProductRel")
        Assert.Equal(before, after)
        Assert.False(File.Exists(vol & "/Temp/QUAVABEX BatWatch.txt"))
    End Sub

End Class
