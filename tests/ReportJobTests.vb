Imports DocumentFormat.OpenXml.Packaging
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports TestShape

Public Class ReportJobTests

    ''' <summary>
    ''' WordReport driven as StartTransformButton_Click drives it, the saved protocol read back.
    ''' </summary>
    <Fact>
    Public Sub ProtocolIsSavedAsLandscapeWordDocument()
        Dim dir As String = NewFolder()
        ' The path ends in .doc, yet the checks below open it as an Open XML package, so what
        ' WordReport saves there is read back as a Word XML document.
        Dim WordDoc As New WordReport(dir & "\Протокол трансформации.doc")
        ' The 25.0 passed here reappears at the end as a left margin of 1417 twips: 25 × 1440 /
        ' 25.4 ≈ 1417.
        WordDoc.Open(Aspose.Words.PaperSize.A4, Aspose.Words.Orientation.Landscape, 25.0, 10.0, -1, -1)
        WordDoc.WriteLn("Протокол трансформации Shape-файлов", Color.Black, "Center", 0.0, 0.0, 18.0, True, False, "Normal")
        ' A name and the value written after it end up in one paragraph, read back as name, colon,
        ' space, value.
        WordDoc.WriteParName("Дата формирования", Color.Black, "Center", 0.0, 0.0, 12.0, True, True)
        WordDoc.WriteParValue("16.12.2026", 12.0, False, False)
        WordDoc.InsertSkip()
        WordDoc.WriteLn("a.shp - трансформирован ", Color.Blue, "Left", 0.0, 0.0, 12.0, False, False, "Normal")
        WordDoc.WriteLn("b.shp:ошибки в файле проекции", Color.Red, "Left", 0.0, 0.0, 12.0, False, False, "Normal")
        WordDoc.WriteParName("Общее число обработанных Shape-файлов", Color.Black, "Left", 0.0, 0.0, 12.0, True, True)
        WordDoc.WriteParValue("2", 12.0, False, False)
        Assert.True(WordDoc.Close())

        Using doc As WordprocessingDocument = WordprocessingDocument.Open(IO.Path.Combine(dir, "Протокол трансформации.doc"), False)
            Dim body As W.Body = doc.MainDocumentPart.Document.Body
            Dim pars = body.Elements(Of W.Paragraph)().ToList()
            ' The first paragraph begins with "Evaluation Only" text placed ahead of the content,
            ' so the content comparison starts from the second paragraph.
            Assert.StartsWith("Evaluation Only", pars(0).InnerText)
            ' InsertSkip gives a one-space paragraph, the trailing space written after
            ' "трансформирован" is not in the document, and the body ends with an empty paragraph.
            Assert.Equal({"Протокол трансформации Shape-файлов", "Дата формирования: 16.12.2026", " ", "a.shp - трансформирован",
                          "b.shp:ошибки в файле проекции", "Общее число обработанных Shape-файлов: 2", ""},
                         pars.Skip(1).Select(Function(p) p.InnerText))
            Assert.Equal(W.JustificationValues.Center, pars(1).ParagraphProperties.Justification.Val.Value)
            Dim title As W.Run = pars(1).Elements(Of W.Run)().Single()
            ' Word stores font size in half-points, so the 18-point title reads back as "36".
            Assert.Equal("36", title.RunProperties.FontSize.Val.Value)
            Assert.NotNull(title.RunProperties.Bold)
            Assert.Equal("0000FF", pars(4).Descendants(Of W.Color)().Single().Val.Value)
            Assert.Equal("FF0000", pars(5).Descendants(Of W.Color)().Single().Val.Value)
            Dim sect As W.SectionProperties = body.Elements(Of W.SectionProperties)().Single()
            Dim size As W.PageSize = sect.Elements(Of W.PageSize)().Single()
            Assert.Equal(W.PageOrientationValues.Landscape, size.Orient.Value)
            ' 16838 twips is 297 mm, the long side of A4, which lands in the width because the
            ' page is landscape.
            Assert.Equal(16838UI, size.Width.Value)
            Assert.Equal(1417UI, sect.Elements(Of W.PageMargin)().Single().Left.Value)
        End Using
    End Sub

    <Fact>
    Public Sub ResetStyleKeepsAHangingIndent()
        Dim WordDoc As New WordReport(IO.Path.Combine(NewFolder(), "r.doc"))
        ' The margin arguments are optional.
        WordDoc.Open(Aspose.Words.PaperSize.A4, Aspose.Words.Orientation.Landscape)
        WordDoc.SetStyle(Color.Blue, "Left", -10.0, 5.0)
        ' Two ResetStyle calls in a row both leave the hanging indent that SetStyle set up: left
        ' 15 with the first line at −10.
        WordDoc.ResetStyle()
        WordDoc.ResetStyle()
        Assert.Equal(15.0, WordDoc.b.ParagraphFormat.LeftIndent)
        Assert.Equal(-10.0, WordDoc.b.ParagraphFormat.FirstLineIndent)
    End Sub

End Class
