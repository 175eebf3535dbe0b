' Builds a Word report with Aspose.Words and saves it to the path given to the constructor. Open
' creates a fresh document and a DocumentBuilder `b`, then sets page size and margins and records
' the usable width in `PageWidth`. The builder methods (SetStyle, ResetStyle, WriteLn,
' WriteParName/WriteParValue, InsertSkip) write at the builder's cursor. The OpenPar, AddTxt2Par
' and InsertPar group builds a detached paragraph in `fParagraph` and then places it in `Bd` by
' index. Call Open first and Close last: Close saves and then drops `b` and `Doc`, so later writes
' need a new Open.
Imports Aspose.Words
Imports Aspose.Words.Font


Class WordReport

    ''' <summary>
    ''' Millimetres per point (25.4 mm per inch, 72 pt per inch). Dividing millimetres by it gives
    ''' points, and multiplying points by it gives millimetres.
    ''' </summary>
    Friend Const pt2mm As Double = 25.4 / 72
    ' <summary>
    ' Файл, в который пишется отчет
    ' </summary>
    Protected ReportPath As String

    ' <summary>
    ' Объект-документ Aspose
    ' </summary>
    Friend Doc As Document


    ' <summary>
    ' Объект-строитель документа
    ' </summary>
    Friend b As DocumentBuilder


    ' <summary>
    ' Объекты-узлы для формирования документов
    ' </summary>
    Friend Bd As Body



    ' <summary>
    ' Ширина страницы в мм
    ' </summary>
    Public PageWidth As Double

    ''' <summary>
    ''' The paragraph being built between OpenPar and InsertPar. It is not in the document until
    ''' InsertPar inserts it, and InsertPar sets it back to Nothing.
    ''' </summary>
    Private fParagraph As Paragraph = Nothing

    Public Sub New(ByVal _Path As String)
        ReportPath = _Path


        ' Подключение лицензии
        Dim ProductLic As New Aspose.Words.License
        ' The file name is relative, so it is resolved against the process's current working
        ' directory.
        ProductLic.SetLicense("License.txt")

    End Sub

    ''' <summary>
    ''' Margins are in millimetres. A negative value, including the default -1, keeps the library's
    ''' default margin, while 0 is applied as a zero margin. Calling Open again replaces the current
    ''' document without saving it. The function always returns True.
    ''' </summary>
    Public Function Open(ByVal PageSize As PaperSize, ByVal PageOrientation As Orientation,
                Optional ByVal LeftMargin As Double = -1, Optional ByVal RightMargin As Double = -1,
                Optional ByVal TopMargin As Double = -1, Optional ByVal BottomMargin As Double = -1) As Boolean
        ' Настройка параметров страницы - ориентация и размер ---------------------------------------
        Doc = New Document()
        ' The first child of a new Document is its single section, and all page setup and body
        ' output use that section.
        Dim sect As Section = Doc.ChildNodes(0)
        sect.PageSetup.Orientation = PageOrientation
        sect.PageSetup.PaperSize = PageSize

        'Задаем поля
        If (LeftMargin >= 0) Then sect.PageSetup.LeftMargin = LeftMargin / pt2mm
        If (RightMargin >= 0) Then sect.PageSetup.RightMargin = RightMargin / pt2mm
        If (TopMargin >= 0) Then sect.PageSetup.TopMargin = TopMargin / pt2mm
        If (BottomMargin >= 0) Then sect.PageSetup.BottomMargin = BottomMargin / pt2mm


        Bd = sect.Body
        ' Usable text width in millimetres, less 4 mm. For example, a 595 pt page with two 56.7 pt
        ' margins gives 481.6 pt × 0.3528 ≈ 169.9 mm, minus 4 ≈ 165.9 mm.
        PageWidth = (sect.PageSetup.PageWidth - sect.PageSetup.RightMargin - sect.PageSetup.LeftMargin) * pt2mm - 4

        b = New DocumentBuilder(Doc)
        b.ParagraphFormat.ClearFormatting()
        b.Font.ClearFormatting()
        'Настройка абзаца
        b.ParagraphFormat.StyleName = "Normal"
        ' These are the defaults for builder text until SetStyle, ResetStyle or InsertSkip changes
        ' them.
        b.ParagraphFormat.Alignment = ParagraphAlignment.Justify
        'Настройка шрифта
        b.Font.Color = Color.Black
        b.Font.Size = 12

        Return True
    End Function

    ' Записывает страницы в файл Word
    Public Function Close() As Boolean
        ' The result stays True unless the save throws.
        Close = True

        Try
            Doc.Save(ReportPath)
        Catch ex As Exception

            ' A failed save shows the message and returns False, but `b` and `Doc` are still
            ' cleared below, so the content is lost.
            MsgBox(ex.Message)
            Close = False
        End Try

        ' Освобождение всех переменных
        b = Nothing
        Doc = Nothing
    End Function

    ' Вставка разрыва страницы
    Public Sub InsertPageBreak()
        b.InsertBreak(BreakType.PageBreak)
    End Sub

    Public Sub InsertSkip()
        ' Formatting is cleared rather than restored, so text written after a skip no longer has
        ' the justified 12 pt defaults from Open until SetStyle is called.
        b.ParagraphFormat.ClearFormatting()
        b.Font.ClearFormatting()
        b.Writeln(" ")
    End Sub

    ''' <summary>
    ''' Sets all formatting on the builder from scratch, so any parameter left at its default is
    ''' reset rather than kept. Use ResetStyle to change only some values. Indents are in points.
    ''' </summary>
    Public Sub SetStyle(Optional clr As Color? = Nothing, Optional ByVal Alignment As String = "Left",
                        Optional ByVal FirstLineIndent As Double = 0,
                        Optional ByVal LeftIndent As Double = 0,
                        Optional ByVal Font_Size As Double = 12, Optional ByVal Font_Bold As Boolean = False,
                        Optional ByVal Font_Italic As Boolean = False, Optional ByVal StyleName As String = "Normal",
                        Optional ByVal Font_Name As String = "Times New Roman")

        'Настройка абзаца
        b.ParagraphFormat.ClearFormatting()
        b.Font.ClearFormatting()
        ' Only "Hdr1" to "Hdr5" select built-in heading styles, and any other name gives Normal.
        Select Case StyleName
            Case "Hdr1"
                b.ParagraphFormat.StyleIdentifier = StyleIdentifier.Heading1
            Case "Hdr2"
                b.ParagraphFormat.StyleIdentifier = StyleIdentifier.Heading2
            Case "Hdr3"
                b.ParagraphFormat.StyleIdentifier = StyleIdentifier.Heading3
            Case "Hdr4"
                b.ParagraphFormat.StyleIdentifier = StyleIdentifier.Heading4
            Case "Hdr5"
                b.ParagraphFormat.StyleIdentifier = StyleIdentifier.Heading5
            Case Else
                b.ParagraphFormat.StyleName = "Normal"
        End Select

        ' Unrecognised alignment text falls back to Left.
        Select Case Alignment
            Case "Left"
                b.ParagraphFormat.Alignment = ParagraphAlignment.Left
            Case "Right"
                b.ParagraphFormat.Alignment = ParagraphAlignment.Right
            Case "Center"
                b.ParagraphFormat.Alignment = ParagraphAlignment.Center
            Case "Justify"
                b.ParagraphFormat.Alignment = ParagraphAlignment.Justify
            Case Else
                b.ParagraphFormat.Alignment = ParagraphAlignment.Left
        End Select

        b.ParagraphFormat.SpaceBefore = 0
        b.ParagraphFormat.SpaceAfter = 0
        'Настройка шрифта

        b.Font.Name = Font_Name
        ' A Nothing colour means black, not the builder's current colour.
        If clr IsNot Nothing Then
            b.Font.Color = clr
        Else
            b.Font.Color = Color.Black
        End If
        b.Font.Size = Font_Size
        b.Font.Bold = Font_Bold
        b.Font.Italic = Font_Italic
        b.ParagraphFormat.FirstLineIndent = FirstLineIndent
        ' A negative first-line indent is a hanging indent. The left indent grows by its size so
        ' the first line still starts at LeftIndent. For example, FirstLineIndent -20 and
        ' LeftIndent 10 give LeftIndent 30, so the first line starts at 10.
        If FirstLineIndent >= 0 Then
            b.ParagraphFormat.LeftIndent = LeftIndent
        Else
            b.ParagraphFormat.LeftIndent = LeftIndent - FirstLineIndent
        End If
    End Sub

    ''' <summary>
    ''' Each argument left as Nothing, or empty for strings, keeps the builder's current value.
    ''' Current values are converted back into SetStyle's string and number forms, and then SetStyle
    ''' applies the full set again.
    ''' </summary>
    Public Sub ResetStyle(Optional ByVal Clr As Color? = Nothing, Optional ByVal Alignment As String = Nothing,
                          Optional ByVal FirstLineIndent As Double? = Nothing,
                          Optional ByVal LeftIndent As Double? = Nothing,
                          Optional ByVal Font_Size As Double? = Nothing, Optional ByVal Font_Bold As Boolean? = Nothing,
                          Optional ByVal Font_Italic As Boolean? = Nothing,
                          Optional ByVal StyleName As String = Nothing, Optional ByVal Font_Name As String = Nothing)

        Dim txtAlignment As String
        Dim LeftIndentVal As Double
        Dim FirstLineIndentVal As Double
        Dim clrVal As Color
        Dim Font_SizeVal As Double
        Dim Font_BoldVal As Boolean
        Dim Font_ItalicVal As Boolean
        Dim StyleNameVal As String
        Dim Font_NameVal As String

        ' Nullable is unwrapped here, and the current builder colour is kept when none is given.
        If Clr IsNot Nothing Then clrVal = Clr Else clrVal = b.Font.Color
        If Alignment Is Nothing OrElse Alignment = "" Then
            ' Distributed reads back as Justify. Any other alignment leaves `txtAlignment` as
            ' Nothing, which SetStyle's Case Else turns into Left.
            Select Case b.ParagraphFormat.Alignment
                Case ParagraphAlignment.Left
                    txtAlignment = "Left"
                Case ParagraphAlignment.Center
                    txtAlignment = "Center"
                Case ParagraphAlignment.Right
                    txtAlignment = "Right"
                Case ParagraphAlignment.Distributed
                    txtAlignment = "Justify"
                Case ParagraphAlignment.Justify
                    txtAlignment = "Justify"
            End Select
        Else
            txtAlignment = Alignment
        End If

        If FirstLineIndent Is Nothing Then FirstLineIndentVal = b.ParagraphFormat.FirstLineIndent Else FirstLineIndentVal = FirstLineIndent
        ' The builder's left indent already holds the hanging amount that SetStyle adds again.
        If LeftIndent Is Nothing Then LeftIndentVal = b.ParagraphFormat.LeftIndent + Math.Min(b.ParagraphFormat.FirstLineIndent, 0) Else LeftIndentVal = LeftIndent
        ' A negative size counts as "not given", like Nothing.
        If Font_Size Is Nothing OrElse Font_Size < 0 Then Font_SizeVal = b.Font.Size Else Font_SizeVal = Font_Size
        If Font_Bold Is Nothing Then Font_BoldVal = b.Font.Bold Else Font_BoldVal = Font_Bold
        If Font_Italic Is Nothing Then Font_ItalicVal = b.Font.Italic Else Font_ItalicVal = Font_Italic
        If StyleName Is Nothing OrElse StyleName = "" Then
            ' Any identifier other than Heading1..Heading5 reads back as Normal.
            Select Case b.ParagraphFormat.StyleIdentifier
                Case StyleIdentifier.Heading1
                    StyleNameVal = "Hdr1"
                Case StyleIdentifier.Heading2
                    StyleNameVal = "Hdr2"
                Case StyleIdentifier.Heading3
                    StyleNameVal = "Hdr3"
                Case StyleIdentifier.Heading4
                    StyleNameVal = "Hdr4"
                Case StyleIdentifier.Heading5
                    StyleNameVal = "Hdr5"
                Case Else
                    StyleNameVal = "Normal"
            End Select
        Else
            StyleNameVal = StyleName
        End If
        If Font_Name Is Nothing OrElse Font_Name = "" Then Font_NameVal = b.Font.Name Else Font_NameVal = Font_Name
        SetStyle(clrVal, txtAlignment, FirstLineIndentVal, LeftIndentVal, Font_SizeVal, Font_BoldVal, Font_ItalicVal, StyleNameVal, Font_NameVal)
    End Sub

    ''' <summary>
    ''' Writes text at the cursor without ending the paragraph. End the paragraph with
    ''' CloseParagraph or a later Writeln.
    ''' </summary>
    Public Sub WritePartParagraph(txt As String, Optional ByVal FlagTrim As Boolean = False)
        b.Write(WordReport.NormUnicode(txt, FlagTrim))
    End Sub

    Public Sub CloseParagraph()
        b.Writeln()
    End Sub

    ''' <summary>
    ''' Applies a full SetStyle and then writes one trimmed, sanitised line that ends the paragraph.
    ''' The font is always SetStyle's default font name.
    ''' </summary>
    Public Sub WriteLn(txt As String, clr As Color, Optional ByVal Alignment As String = "Left",
                       Optional ByVal FirstLineIndent As Double = 0, Optional ByVal LeftIndent As Double = 0,
                       Optional ByVal Font_Size As Double = 12, Optional ByVal Font_Bold As Boolean = False,
                       Optional ByVal Font_Italic As Boolean = False, Optional ByVal StyleName As String = "Normal")

        SetStyle(clr, Alignment, FirstLineIndent, LeftIndent, Font_Size, Font_Bold, Font_Italic, StyleName)
        b.Writeln(WordReport.NormUnicode(txt, True))
    End Sub

    ''' <summary>
    ''' Starts a "name: " label in its own full style, bold italic by default. The paragraph is left
    ''' open so WriteParValue can follow on the same line. The name is not passed through
    ''' NormUnicode.
    ''' </summary>
    Public Sub WriteParName(ByVal ParName As String, ByVal clr As Color, Optional ByVal Alignment As String = "Left",
                            Optional ByVal FirstLineIndent As Double = 0,
                            Optional ByVal LeftIndent As Double = 0, Optional ByVal Font_Size As Double = 12,
                            Optional ByVal Font_Bold As Boolean = True,
                            Optional ByVal Font_Italic As Boolean = True)

        SetStyle(clr, Alignment, FirstLineIndent, LeftIndent, Font_Size, Font_Bold, Font_Italic)
        b.Write(ParName & ": ")
    End Sub

    ''' <summary>
    ''' Continues the paragraph opened by WriteParName. Font_Size 0 or below keeps the current size,
    ''' while bold and italic are always set. The paragraph is then ended.
    ''' </summary>
    Public Sub WriteParValue(ByVal Value As String, Optional ByVal Font_Size As Double = 0, Optional ByVal Font_Bold As Boolean = False,
                             Optional ByVal Font_Italic As Boolean = False)
        If Font_Size > 0 Then b.Font.Size = Font_Size
        b.Font.Bold = Font_Bold
        b.Font.Italic = Font_Italic
        b.Write(WordReport.NormUnicode(Value, True))
        b.Writeln()
    End Sub


    ''' <summary>
    ''' Replaces each UTF-16 surrogate pair with a single "?" and copies runs of ordinary characters
    ''' unchanged. For example, "a", a pair, then "b" gives "a?b". A lone surrogate unit is copied
    ''' as is. Nothing gives "", and strings shorter than 2 are returned untrimmed even when
    ''' FlagTrim is True.
    ''' </summary>
    Public Shared Function NormUnicode(Src As String, Optional ByVal FlagTrim As Boolean = True) As String
        ' Удаление иероглифов из строки
        ' Вход: Src=> исходная строка
        ' Выход: Приведение символов Unicode к символам ANSI

        Dim FlagSurr As Boolean
        Dim StartP, FinishP As Integer
        Dim StrRes As String
        Dim i As Integer

        If Src Is Nothing Then Return ""
        If Src.Length < 2 Then Return Src

        StrRes = ""

        Dim LenSrc As Integer = Src.Length
        FlagSurr = False
        StartP = 0 'Начало подстроки в строке Src, содержащей обычные символы

        For i = 0 To LenSrc - 1
            ' This is the second unit of a pair already replaced, so it is skipped and the next
            ' plain run starts after it.
            If FlagSurr Then
                FlagSurr = False
                StartP = i + 1
                Continue For
            End If

            ' The index guard makes sure a following unit exists before the pair test.
            If (i < LenSrc - 1) AndAlso Char.IsSurrogatePair(Src, i) Then
                'Если строка содержит суррогаты, то идентификация и
                'замена иероглифа знаком вопроса
                FlagSurr = True
                FinishP = i - 1 'Последний элемент подстроки без иероглифов в исходной строке
                ' Copies the plain run from `StartP` up to the character before the pair, and does
                ' nothing when the pair follows another pair directly.
                If StartP <= FinishP Then StrRes &= Src.Substring(StartP, FinishP - StartP + 1)
                StrRes &= "?"
                Continue For 'Пропускаем замещаемый иероглиф
            Else

            End If
        Next
        FinishP = LenSrc - 1
        ' Flushes the trailing plain run after the last pair, or the whole string when there were
        ' no pairs.
        If StartP <= FinishP Then StrRes &= Src.Substring(StartP, FinishP - StartP + 1)


        If FlagTrim Then
            ' VB Trim removes leading and trailing spaces only.
            Return Trim(StrRes)
        Else
            Return StrRes
        End If

    End Function

#Region "Работа абзацами"
    ''' <summary>
    ''' Starts a detached Normal paragraph in `fParagraph`, replacing any one not yet inserted.
    ''' Alignment and indent rules match SetStyle. Follow with AddTxt2Par or AddObject2Par, then
    ''' InsertPar.
    ''' </summary>
    Public Sub OpenPar(Optional ByVal Alignment As String = "Left", Optional ByVal FirstLineIndent As Double = 0, Optional ByVal LeftIndent As Double = 0)

        fParagraph = New Paragraph(Doc)
        fParagraph.ParagraphFormat.StyleName = "Normal"


        Select Case Alignment
            Case "Left"
                fParagraph.ParagraphFormat.Alignment = ParagraphAlignment.Left
            Case "Right"
                fParagraph.ParagraphFormat.Alignment = ParagraphAlignment.Right
            Case "Center"
                fParagraph.ParagraphFormat.Alignment = ParagraphAlignment.Center
            Case "Justify"
                fParagraph.ParagraphFormat.Alignment = ParagraphAlignment.Justify
            Case Else
                fParagraph.ParagraphFormat.Alignment = ParagraphAlignment.Left
        End Select

        fParagraph.ParagraphFormat.FirstLineIndent = FirstLineIndent

        If FirstLineIndent >= 0 Then
            fParagraph.ParagraphFormat.LeftIndent = LeftIndent
        Else
            fParagraph.ParagraphFormat.LeftIndent = LeftIndent - FirstLineIndent
        End If

    End Sub

    ''' <summary>
    ''' Appends one run with its own font to the open paragraph, independent of the builder's
    ''' formatting. OpenPar must have been called since the last InsertPar. A Nothing colour means
    ''' black.
    ''' </summary>
    Public Sub AddTxt2Par(txt As String, Optional ByVal FlagTrim As Boolean = False, Optional ByVal clr As Color? = Nothing,
                          Optional ByVal Font_Size As Double = 12, Optional ByVal Font_Bold As Boolean = False, Optional ByVal Font_Italic As Boolean = False,
                          Optional ByVal Font_Name As String = "Times New Roman")
        Dim Run As Run = New Run(Doc)
        If clr Is Nothing Then
            Run.Font.Color = Color.Black
        Else
            Run.Font.Color = clr
        End If
        Run.Font.Bold = Font_Bold
        Run.Font.Italic = Font_Italic
        Run.Font.Name = Font_Name
        Run.Font.Size = Font_Size

        Run.Text = WordReport.NormUnicode(txt, FlagTrim)
        fParagraph.AppendChild(Run)
    End Sub

    ''' <summary>
    ''' Converts a value to text and appends it as a trimmed run. ToString uses the current culture.
    ''' </summary>
    Public Sub AddObject2Par(obj As Object, Optional ByVal clr As Color? = Nothing,
                                Optional ByVal Font_Size As Double = 12,
                                Optional ByVal Font_Bold As Boolean = False, Optional ByVal Font_Italic As Boolean = False,
                                Optional ByVal Font_Name As String = "Times New Roman", Optional ByVal accuracy As Integer = -1)
        'Публикация объекта в строку с требуемой точностью
        Dim txt As String = ""
        If TypeOf obj Is Integer Then
            Dim l As Integer = obj
            txt = l.ToString
        ElseIf TypeOf obj Is Double Then
            ' A non-negative accuracy rounds to that many decimals, for example 3.14159 with 2
            ' gives "3.14".
            If accuracy >= 0 Then
                Dim r As Double = Math.Round(CDbl(obj), accuracy)
                txt = r.ToString
            Else
                txt = obj.ToString
            End If
        ElseIf TypeOf obj Is Date Then
            ' For dates, any non-negative accuracy switches to the short date pattern "d" and
            ' drops the time.
            If accuracy >= 0 Then
                Dim dt As Date = obj
                txt = dt.ToString("d")
            Else
                Dim dt As Date = obj
                txt = dt.ToString
            End If

        ElseIf TypeOf obj Is String Then
            ' Other types leave `txt` empty, and an empty run is still appended.
            txt = obj
        End If

        AddTxt2Par(txt, True, clr, Font_Size, Font_Bold, Font_Italic, Font_Name)

    End Sub

    ''' <summary>
    ''' Writes an optional "; " separator, an italic "name : " label and the value. Nothing values
    ''' write nothing at all, not even the separator.
    ''' </summary>
    Public Sub AddObjectWithName2Par(name As String, obj As Object, Optional ByVal accuracy As Integer = -1,
                                 Optional ByVal notFirst As Boolean = False)
        ' Never assigned, so it stays Nothing and AddTxt2Par uses black.
        Dim clr As Color?
        If obj Is Nothing Then
            Exit Sub
        Else
            If notFirst Then AddTxt2Par("; ", False, clr)
            AddTxt2Par(name & " : ", False, clr, 12, False, True)
            AddObject2Par(obj, clr, accuracy:=accuracy)
        End If
    End Sub

    Public Function InsertPar(Optional ByVal InsertParPos As Integer? = Nothing) As Integer
        Dim i As Integer
        ' By default the paragraph goes just before the body's last child node.
        If InsertParPos IsNot Nothing Then i = InsertParPos Else i = Bd.ChildNodes.Count - 1
        Bd.ChildNodes.Insert(i, fParagraph)
        fParagraph = Nothing
        ' Returns the index after the inserted paragraph, so passing it back to the next call
        ' places paragraphs in order.
        InsertPar = i + 1
    End Function

    Public Function InsertSkipPar(Optional ByVal InsertParPos As Integer? = Nothing) As Integer
        OpenPar()
        ' Two spaces are kept because FlagTrim defaults to False here.
        AddTxt2Par("  ")

        InsertSkipPar = InsertPar(InsertParPos)
    End Function


#End Region

End Class
