' Part of the SQL Server stand-in (see Program.vb): writes the little-endian values and the tokens of TDS.
Imports System.IO
Imports System.Text

Public Class TdsWriter
    Private ReadOnly data As New MemoryStream

    Public Sub B(ByVal value As Integer)
        data.WriteByte(CByte(value And &HFF))
    End Sub

    Public Sub Bytes(ByVal value As Byte())
        data.Write(value, 0, value.Length)
    End Sub

    Public Sub U2(ByVal value As Integer)
        Bytes(BitConverter.GetBytes(CUShort(value And &HFFFF)))
    End Sub

    Public Sub I4(ByVal value As Integer)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    Public Sub I8(ByVal value As Long)
        Bytes(BitConverter.GetBytes(value))
    End Sub

    ''' <summary>B_VARCHAR: a count of characters in one byte, then UTF-16.</summary>
    Public Sub BText(ByVal value As String)
        B(value.Length)
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    ''' <summary>US_VARCHAR: a count of characters in two bytes, then UTF-16.</summary>
    Public Sub UsText(ByVal value As String)
        U2(value.Length)
        Bytes(Encoding.Unicode.GetBytes(value))
    End Sub

    ''' <summary>A token whose body follows its two-byte length.</summary>
    Public Sub Token(ByVal type As Integer, ByVal body As TdsWriter)
        Dim content As Byte() = body.ToArray()
        B(type)
        U2(content.Length)
        Bytes(content)
    End Sub

    ''' <summary>
    ''' DONE (&amp;HFD), DONEPROC (&amp;HFE) or DONEINPROC (&amp;HFF). SqlClient takes the count as affected
    ''' rows unless the command is a SELECT (&amp;HC1).
    ''' </summary>
    Public Sub Done(ByVal type As Integer, ByVal status As Integer, ByVal count As Long, Optional ByVal command As Integer = &HC1)
        B(type)
        U2(status)
        U2(command)
        I8(count)
    End Sub

    ''' <summary>ERROR, class 16, so that the client raises a SqlException.</summary>
    Public Sub [Error](ByVal number As Integer, ByVal message As String)
        Dim body As New TdsWriter
        body.I4(number)
        body.B(1)
        body.B(16)
        body.UsText(message)
        body.BText("WELNONO")
        body.BText("")
        body.I4(1)
        Token(&HAA, body)
    End Sub

    Public Function ToArray() As Byte()
        Return data.ToArray()
    End Function
End Class
