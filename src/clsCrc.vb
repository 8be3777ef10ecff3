''' <summary>
''' CRC-32 (the polynomial of zip and PNG) over a byte array.
''' </summary>
Public Class clsCrc

    Private ReadOnly Table(255) As UInteger

    Public Sub New()
        For n As Integer = 0 To 255
            Dim c As UInteger = CUInt(n)
            For k As Integer = 1 To 8
                If (c And 1UI) <> 0 Then c = &HEDB88320UI Xor (c >> 1) Else c = c >> 1
            Next
            Table(n) = c
        Next
    End Sub

    ''' <summary>
    ''' CRC of Data(0) to Data(LastIndex), continuing from a previous result Crc (0 to start).
    ''' </summary>
    Public Function CRC32(ByVal Data() As Byte, ByVal LastIndex As Integer, ByVal Crc As Integer) As Integer
        Dim c As UInteger = Not BitConverter.ToUInt32(BitConverter.GetBytes(Crc), 0)
        For i As Integer = 0 To LastIndex
            c = Table(CInt((c Xor Data(i)) And &HFFUI)) Xor (c >> 8)
        Next
        Return BitConverter.ToInt32(BitConverter.GetBytes(Not c), 0)
    End Function

End Class
