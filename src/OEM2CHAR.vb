Module OEM2CHAR
    Private Declare Function OemToCharBuff Lib "user32" Alias "OemToCharBuffA" ( _
ByVal strr As String, ByVal strw As String, ByVal l As Integer) As Boolean
    Private Declare Function CharToOemBuff Lib "user32" Alias "CharToOemBuffA" ( _
    ByVal strr As String, ByVal strw As String, ByVal l As Integer) As Boolean
    ' Перекодировка из кодировки DOS (OEM) в кодировку Windows (ANSI, CHARSET)
    Public Function OEM2Char(ByVal txtSrc As String, ByVal FlagEncode As Boolean) As String
        OEM2Char = txtSrc ' Результирующая строка
        ' The result starts as the source text, so it has the same length as the converted text.
        ' Conversion runs only when FlagEncode is True; otherwise the text comes back unchanged.
        If FlagEncode Then OemToCharBuff(txtSrc, OEM2Char, Len(txtSrc))
    End Function
    ' Перекодировка из кодировки Windows (ANSI, CHARSET) в кодировку DOS (OEM)
    Function Char2OEM(ByVal txtSrc As String, ByVal FlagEncode As Boolean) As String
        Char2OEM = txtSrc ' Результирующая строка
        If FlagEncode Then CharToOemBuff(txtSrc, Char2OEM, Len(txtSrc))
    End Function
End Module
