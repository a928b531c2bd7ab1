' Stand-in for the Windows DLLs CRC32.dll (CRC32) and ProcessBytes.dll (InitArea, MoveArea,
' CompArea), which are not to be had here. Compiled into BatWatchFunctions as Shared members, so
' the existing calls keep their form.
Partial Public Class BatWatchFunctions

    'Standard CRC-32 (polynomial EDB88320) of inBuffLen bytes from inOffset, in 4 bytes of rtnCRC.
    Public Shared Function CRC32(ByVal inBuff As Byte(), ByVal inOffset As Integer, _
                                 ByVal inBuffLen As Integer, ByVal rtnCRC As Byte()) As Integer
        Dim Crc As UInteger = &HFFFFFFFFUI
        Dim i As Integer
        Dim Bit As Integer
        For i = inOffset To inOffset + inBuffLen - 1
            Crc = Crc Xor inBuff(i)
            For Bit = 1 To 8
                If (Crc And 1UI) <> 0 Then
                    Crc = (Crc >> 1) Xor &HEDB88320UI
                Else
                    Crc = Crc >> 1
                End If
            Next
        Next
        Crc = Crc Xor &HFFFFFFFFUI
        Array.Copy(BitConverter.GetBytes(Crc), rtnCRC, 4)
        Return 0
    End Function

    'Fills the first ToLen bytes with the character InitChar.
    Public Shared Function InitArea(ByVal ToArea() As Byte, ByVal ToLen As Integer, _
                                    ByVal InitChar As String) As Integer
        Dim i As Integer
        For i = 0 To ToLen - 1
            ToArea(i) = CByte(AscW(InitChar))
        Next
        Return 0
    End Function

    Public Shared Function MoveArea(ByVal ToArea() As Byte, ByVal ToOffset As Integer, _
                                    ByVal FromArea() As Byte, ByVal FromOffset As Integer, _
                                    ByVal ToLen As Integer) As Integer
        Array.Copy(FromArea, FromOffset, ToArea, ToOffset, ToLen)
        Return 0
    End Function

    'Returns 0 when the two ranges are equal.
    Public Shared Function CompArea(ByVal Area1() As Byte, ByVal Offset1 As Integer, _
                                    ByVal Area2() As Byte, ByVal Offset2 As Integer, _
                                    ByVal ToLen As Integer) As Integer
        Dim i As Integer
        For i = 0 To ToLen - 1
            If Area1(Offset1 + i) <> Area2(Offset2 + i) Then Return 1
        Next
        Return 0
    End Function

End Class
