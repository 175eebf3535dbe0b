' Reads a projection file from disk and passes its text to the inherited Init_From_WKT, which
' builds CoordSystem and reports problems through ErrTxt.
Imports System.IO

Friend Class ExtWKTsrsClass
    Inherits WKTsrsClass

    Public PrjPath As String

    Public Sub New()
        PrjPath = ""
    End Sub


    Public Sub Init(ByVal _PrjPath As String, Optional _OnlyNotProjected As Boolean = False)
        OnlyNotProjected = _OnlyNotProjected
        PrjPath = Trim(_PrjPath)

        '--проверяем наличие файла проекции
        '<полный путь к Shape-файлу с расширением прj>
        If Not System.IO.File.Exists(PrjPath) Then
            ErrTxt = "Не найден файл проекции"
            Return
        End If

        '--читаем файл проекции
        Dim tr As System.IO.TextReader
        ' The file is read as windows-1251 and its trimmed lines are joined with no separator
        ' before parsing. A missing or empty file only sets ErrTxt and returns, so any earlier
        ' CoordSystem stays in place.
        tr = New System.IO.StreamReader(PrjPath, System.Text.Encoding.GetEncoding("windows-1251"))
        Ext_Value = "" : Dim S As String = tr.ReadLine()
        While Not S Is Nothing
            Ext_Value = Ext_Value & Trim(S)
            S = tr.ReadLine()
        End While
        tr.Close()
        Ext_Value = Trim(Ext_Value)


        '---проверим файл проекции
        If Ext_Value = "" Then ErrTxt = "Пустой файл проекции" : Return

        Call Init_From_WKT(Ext_Value, OnlyNotProjected)

    End Sub

End Class
