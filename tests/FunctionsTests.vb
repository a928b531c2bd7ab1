Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports Xunit

Public Class FunctionsTests

    Private Bat As New BatWatchFunctions.BatWatchFunctions

    Public Sub New()
        Harness.Init()
    End Sub

    Private Function WriteFile(ByVal inDir As String, ByVal inName As String, ByVal ParamArray inLines() As String) As String
        Dim f As String = Harness.DataPath & "\" & inDir & "\" & inName & ".txt"
        File.WriteAllLines(f, inLines)
        Return f
    End Function

    <Fact>
    Public Sub GetSetReadsValueBlankAndMissing()
        Dim v As String = ""
        Assert.Equal("", Bat.GetSet(v, "DftSigSvrPort"))
        Assert.Equal("7788", v)
        Assert.Contains("DebugMode", Bat.GetSet(v, "DebugMode"))
        Assert.Equal("", Bat.GetSet(v, "DebugMode", True))
        Assert.Equal("", v)
        Assert.Contains("NoSuchSetting", Bat.GetSet(v, "NoSuchSetting", True))
    End Sub

    <Fact>
    Public Sub GetActionIDReadsGoodFileAndReportsErrors()
        Dim rec = Bat.GetActionID(WriteFile("ActionIDs", "Good", "* comment", "SendEmail=True",
            "FromAddr=ops@example.com", "ToAddr=a@example.com", "CcAddr=b@example.com",
            "SMTPPort=2525", "WriteEventLog=True", "EventType=Warning"))
        Assert.Equal("", Bat.EMsg)
        Assert.Equal("ops@example.com", rec.EmailFromAddr.Address)
        Assert.Equal(1, rec.EmailToAddr.Count)
        Assert.Equal(2525, rec.EmailSMTPPort)
        Assert.Equal(BatWatchFunctions.ActionRec.EventTypeVals.EventWarning, rec.EventType)

        Bat.GetActionID(WriteFile("ActionIDs", "BadLine", "SendEmail=True", "", "Colour=Red"))
        Assert.Contains("Line 3 Invalid Parameter Colour", Bat.EMsg)

        Bat.GetActionID(WriteFile("ActionIDs", "NoFrom", "SendEmail=True", "ToAddr=a@example.com"))
        Assert.Equal("From address was not specified.", Bat.EMsg)
    End Sub

    <Fact>
    Public Sub GetDeadlineSettingsReadsGoodFileAndReportsErrors()
        WriteFile("ActionIDs", "DLAct", "WriteEventLog=True")
        Dim rec = Bat.GetDeadlineSettings(WriteFile("Deadlines", "Nightly", "ScheduleType=Weekly",
            "ScheduleValue=5 1", "ScheduleTime=9:00 PM", "ActionFileName=DLAct", "RecencyType=Hour",
            "RecencyValue=12", "ItemName=Load", "ItemName=Backup"))
        Assert.Equal("", Bat.EMsg)
        Assert.Equal("Nightly", rec.DLNameShort)
        Assert.Equal(2, rec.DLNumItems)
        Assert.Equal("Backup", rec.DLItemName(2))
        Assert.Equal("1", rec.DLDoP(1))
        Assert.True(rec.DLActRec.WriteEventLog)

        Bat.GetDeadlineSettings(WriteFile("Deadlines", "BadLine", "ScheduleType=Daily", "RecencyType=Year"))
        Assert.Contains("Line 2 Recency type must be", Bat.EMsg)

        Bat.GetDeadlineSettings(WriteFile("Deadlines", "NoAction", "ScheduleType=Daily", "ScheduleTime=9:00"))
        Assert.Equal("ActionFileName must be specified.", Bat.EMsg)
    End Sub

    ''' <summary>Sends "0001ECHO" framed by BuildPacket over a loopback socket and reads it back.</summary>
    Private Function SendPacket(ByVal inCorrupt As Boolean, ByRef outCRCErr As String) As String
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim client As New TcpClient("127.0.0.1", CType(listener.LocalEndpoint, IPEndPoint).Port)
        Dim server As TcpClient = listener.AcceptTcpClient()
        Dim data() As Byte = Encoding.ASCII.GetBytes("0001ECHO")
        Dim pkt(255) As Byte
        Dim pktLen As Integer
        Bat.BuildPacket(data, pkt, data.Length, pktLen, "", True, False)
        Assert.Equal("FF00012", Encoding.ASCII.GetString(pkt, 0, 7))
        If inCorrupt Then pkt(9) = pkt(9) Xor CByte(1)
        client.GetStream().Write(pkt, 0, pktLen)
        Dim buf(255) As Byte
        Dim outStr As String = ""
        Dim outLen As Integer
        Dim c1(3) As Byte
        Dim c2(3) As Byte
        Assert.Equal(0, Bat.GetPacket(server, server.GetStream(), "Test", "", "Y", buf, outStr, outLen, outCRCErr, c1, c2))
        client.Close()
        server.Close()
        listener.Stop()
        Return outStr
    End Function

    <Fact>
    Public Sub PacketRoundTripChecksCRC()
        Dim crcErr As String = ""
        Assert.Equal("0001ECHO", SendPacket(False, crcErr))
        Assert.Equal("N", crcErr)
        SendPacket(True, crcErr)
        Assert.Equal("Y", crcErr)
    End Sub

End Class
