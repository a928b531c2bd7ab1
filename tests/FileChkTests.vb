Imports System.IO
Imports Xunit

Public Class FileChkTests

    Public Sub New()
        Harness.Init()
    End Sub

    <Fact>
    Public Sub ChecksExistenceSizeAndAge()
        Dim f As String = Harness.NewDir() & "/data.dat"
        File.WriteAllBytes(f, New Byte(1999) {})
        File.SetLastWriteTime(f, Date.Now.AddHours(-2))
        Assert.Equal(0, Harness.Run("BatWatchFileChk.exe", "-F " & f & " -S 1K -T 3H").Code)
        For Each c In {({"-F " & f & " -S 2K", "File size error"}),
                       ({"-F " & f & " -T 60M", "File write date error"}),
                       ({"-F " & f & "x", "File not found"}),
                       ({"-F " & f & " -S 10X", "Unit if specified must be B, K, M, or G"}),
                       ({"-F " & f & " -T 1a5", "Value must be digits"})}
            Dim r = Harness.Run("BatWatchFileChk.exe", c(0))
            Assert.Equal(1, r.Code)
            Assert.Contains(c(1), r.Err)
        Next
        Assert.Contains("Usage: BatWatchFileChk", Harness.Run("BatWatchFileChk.exe", "-?").Out)
    End Sub

End Class
