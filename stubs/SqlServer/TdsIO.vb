' Part of the stand-in for SQL Server (see Program.vb): byte-level helpers for TDS tokens.
Imports System.IO
Imports System.Text

''' <summary>Builds a stream of TDS tokens (little-endian).</summary>
Class TokenWriter
    Inherits BinaryWriter

    Sub New()
        MyBase.New(New MemoryStream())
    End Sub

    Sub U8(v As Integer)
        Write(CByte(v And &HFF))
    End Sub

    Sub U16(v As Integer)
        Write(CUShort(v And &HFFFF))
    End Sub

    Sub BE16(v As Integer)
        U8(v >> 8) : U8(v)
    End Sub

    Sub Str(s As String)
        Write(Encoding.Unicode.GetBytes(s))
    End Sub

    ''' <summary>B_VARCHAR: 1-byte char count, UTF-16 text.</summary>
    Sub BVar(s As String)
        If s.Length > 255 Then s = s.Substring(0, 255)
        U8(s.Length) : Str(s)
    End Sub

    ''' <summary>US_VARCHAR: 2-byte char count, UTF-16 text.</summary>
    Sub UsVar(s As String)
        U16(s.Length) : Str(s)
    End Sub

    ''' <summary>A token with a 2-byte length before its body.</summary>
    Sub Sized(token As Integer, body As Action(Of TokenWriter))
        Dim b As New TokenWriter()
        body(b)
        Dim bytes = b.ToArray()
        U8(token) : U16(bytes.Length) : Write(bytes)
    End Sub

    ''' <summary>DONE (0xFD), DONEPROC (0xFE) or DONEINPROC (0xFF).</summary>
    Sub Done(token As Integer, status As Integer, curCmd As Integer, count As Long)
        U8(token) : U16(status) : U16(curCmd) : Write(count)
    End Sub

    Sub EnvChange(type As Integer, newValue As String, oldValue As String)
        Sized(&HE3, Sub(b)
                        b.U8(type) : b.BVar(newValue) : b.BVar(oldValue)
                    End Sub)
    End Sub

    Sub ErrorToken(message As String)
        If message.Length > 4000 Then message = message.Substring(0, 4000)
        Sized(&HAA, Sub(b)
                        b.Write(50000) : b.U8(1) : b.U8(16) ' number, state, class
                        b.UsVar(message) : b.BVar("SqlServer") : b.BVar("") : b.Write(1)
                    End Sub)
    End Sub

    Function ToArray() As Byte()
        Flush()
        Return DirectCast(BaseStream, MemoryStream).ToArray()
    End Function
End Class

''' <summary>Reads little-endian values from a received message.</summary>
Class Reader
    ReadOnly b As Byte()
    Public Pos As Integer

    Sub New(bytes As Byte(), start As Integer)
        b = bytes : Pos = start
    End Sub

    ReadOnly Property AtEnd As Boolean
        Get
            Return Pos >= b.Length
        End Get
    End Property

    Function U8() As Integer
        Pos += 1 : Return b(Pos - 1)
    End Function

    Function U16() As Integer
        Pos += 2 : Return BitConverter.ToUInt16(b, Pos - 2)
    End Function

    Function I16() As Short
        Pos += 2 : Return BitConverter.ToInt16(b, Pos - 2)
    End Function

    Function I32() As Integer
        Pos += 4 : Return BitConverter.ToInt32(b, Pos - 4)
    End Function

    Function U32() As UInteger
        Pos += 4 : Return BitConverter.ToUInt32(b, Pos - 4)
    End Function

    Function I64() As Long
        Pos += 8 : Return BitConverter.ToInt64(b, Pos - 8)
    End Function

    Function F32() As Single
        Pos += 4 : Return BitConverter.ToSingle(b, Pos - 4)
    End Function

    Function F64() As Double
        Pos += 8 : Return BitConverter.ToDouble(b, Pos - 8)
    End Function

    ''' <summary>An unsigned little-endian integer of n bytes.</summary>
    Function UN(n As Integer) As Long
        Dim v As Long = 0
        For i = n - 1 To 0 Step -1
            v = (v << 8) Or b(Pos + i)
        Next
        Pos += n : Return v
    End Function

    Function Bytes(n As Integer) As Byte()
        Dim r(n - 1) As Byte
        Buffer.BlockCopy(b, Pos, r, 0, n)
        Pos += n : Return r
    End Function

    Function Str(chars As Integer) As String
        Return Encoding.Unicode.GetString(Bytes(chars * 2))
    End Function

    ''' <summary>Partially length-prefixed bytes (PLP); Nothing for NULL.</summary>
    Function Plp() As Byte()
        If I64() = -1 Then Return Nothing
        Dim ms As New MemoryStream()
        Do
            Dim n = I32()
            If n = 0 Then Return ms.ToArray()
            ms.Write(Bytes(n), 0, n)
        Loop
    End Function
End Class
