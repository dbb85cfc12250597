''' <summary>
''' Decodes a string by XORing each character's low byte with (length - index) and its high byte
''' with index; applying it twice restores the input.
''' </summary>
Public Class StringDecoder
    Public Shared Function DecodeString(ByVal value As String) As String
        Dim length As Integer = value.Length
        Dim chars(length - 1) As Char
        For i As Integer = 0 To chars.Length - 1
            Dim code As Integer = AscW(value.Chars(i))
            Dim low As Integer = (code Xor (length - i)) And &HFF
            Dim high As Integer = ((code >> 8) Xor i) And &HFF
            chars(i) = ChrW((high << 8) Or low)
        Next
        ' Interning makes equal results share one instance.
        Return String.Intern(New String(chars))
    End Function
End Class
