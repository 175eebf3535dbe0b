' Stand-in for Aspose.Words, a commercial library whose registry copy needs a paid licence and is
' not used here. No licence is made or accepted: like the library without one, it stays in
' evaluation mode, and every document it saves opens with a one-line evaluation notice.
' Save writes a Word (WordprocessingML) document through DocumentFormat.OpenXml.
' Only the members that src/ calls.
Imports W = DocumentFormat.OpenXml.Wordprocessing
Imports DocumentFormat.OpenXml.Packaging

Namespace Aspose.Words

    ''' <summary>
    ''' Whatever the extension of fileName, a WordprocessingML package is written here; Aspose.Words
    ''' picks the save format from the extension, so a name ending in .pdf or .doc would get that
    ''' other format there.
    ''' </summary>
    Public Enum PaperSize
        A4
    End Enum

    Public Enum Orientation
        Portrait
        Landscape
    End Enum

    Public Enum BreakType
        PageBreak
    End Enum

    Public Enum ParagraphAlignment
        Left
        Center
        Right
        Justify
        Distributed
    End Enum

    Public Enum StyleIdentifier
        Normal
        Heading1
        Heading2
        Heading3
        Heading4
        Heading5
    End Enum

    Public Class License
        ''' <summary>
        ''' No key is accepted, whatever the file holds: the library stays in evaluation mode.
        ''' </summary>
        Public Sub SetLicense(ByVal licenseName As String)
        End Sub
    End Class

    Public Class Node
    End Class

    Public Class NodeCollection
        Private Items As New List(Of Node)

        Default Public ReadOnly Property Item(ByVal index As Integer) As Node
            Get
                Return Items(index)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return Items.Count
            End Get
        End Property

        Public Sub Insert(ByVal index As Integer, ByVal node As Node)
            Items.Insert(index, node)
        End Sub

        Friend Function IndexOf(ByVal node As Node) As Integer
            Return Items.IndexOf(node)
        End Function
    End Class

    Public Class Font
        Public Name As String
        Public Size As Double
        Public Bold As Boolean
        Public Italic As Boolean
        Public Color As Color

        Public Sub New()
            ClearFormatting()
        End Sub

        Public Sub ClearFormatting()
            Name = "Times New Roman" : Size = 12 : Bold = False : Italic = False : Color = Color.Empty
        End Sub

        Friend Function Clone() As Font
            Return DirectCast(MemberwiseClone(), Font)
        End Function
    End Class

    Public Class ParagraphFormat
        Public StyleName As String
        Public StyleIdentifier As StyleIdentifier
        Public Alignment As ParagraphAlignment
        Public SpaceBefore As Double
        Public SpaceAfter As Double
        Public FirstLineIndent As Double
        Public LeftIndent As Double

        Public Sub New()
            ClearFormatting()
        End Sub

        Public Sub ClearFormatting()
            StyleName = "Normal" : StyleIdentifier = StyleIdentifier.Normal : Alignment = ParagraphAlignment.Left
            SpaceBefore = 0 : SpaceAfter = 0 : FirstLineIndent = 0 : LeftIndent = 0
        End Sub

        Friend Function Clone() As ParagraphFormat
            Return DirectCast(MemberwiseClone(), ParagraphFormat)
        End Function
    End Class

    Public Class Run
        Public Font As New Font
        Public Text As String = ""
        Friend PageBreak As Boolean

        Public Sub New(ByVal doc As Document)
        End Sub
    End Class

    Public Class Paragraph
        Inherits Node
        Public ParagraphFormat As New ParagraphFormat
        Friend ReadOnly Runs As New List(Of Run)

        Public Sub New(ByVal doc As Document)
        End Sub

        Public Function AppendChild(ByVal newChild As Run) As Run
            Runs.Add(newChild)
            Return newChild
        End Function
    End Class

    Public Class Body
        Public ReadOnly ChildNodes As New NodeCollection
    End Class

    Public Class PageSetup
        Public Orientation As Orientation = Orientation.Portrait
        Public PaperSize As PaperSize = PaperSize.A4
        Public LeftMargin As Double = 72
        Public RightMargin As Double = 72
        Public TopMargin As Double = 72
        Public BottomMargin As Double = 72

        ''' <summary>
        ''' In points: A4 is 210 by 297 mm, its long side across in landscape.
        ''' </summary>
        Public ReadOnly Property PageWidth As Double
            Get
                ' PageWidth is read-only here and follows only Orientation; in Aspose.Words
                ' PageWidth can also be set.
                Return If(Orientation = Orientation.Landscape, 297, 210) / 25.4 * 72
            End Get
        End Property

        Friend ReadOnly Property PageHeight As Double
            Get
                Return If(Orientation = Orientation.Landscape, 210, 297) / 25.4 * 72
            End Get
        End Property
    End Class

    Public Class Section
        Inherits Node
        Public ReadOnly PageSetup As New PageSetup
        Public ReadOnly Body As New Body
    End Class

    Public Class Document
        Public ReadOnly ChildNodes As New NodeCollection

        ''' <summary>
        ''' One section whose body holds one empty paragraph.
        ''' </summary>
        Public Sub New()
            Dim sect As New Section
            sect.Body.ChildNodes.Insert(0, New Paragraph(Me))
            ChildNodes.Insert(0, sect)
        End Sub

        Public Sub Save(ByVal fileName As String)
            Dim sect As Section = DirectCast(ChildNodes(0), Section)
            Dim body As New W.Body()
            Dim notice As New Paragraph(Me)
            notice.AppendChild(New Run(Me)).Text = "Evaluation Only. Created by the Aspose.Words stand-in in evaluation mode: no licence is accepted."
            body.Append(ToXml(notice))
            For i As Integer = 0 To sect.Body.ChildNodes.Count - 1
                body.Append(ToXml(DirectCast(sect.Body.ChildNodes(i), Paragraph)))
            Next
            Dim ps As PageSetup = sect.PageSetup
            body.Append(New W.SectionProperties(
                New W.PageSize() With {.Width = CUInt(ps.PageWidth * 20), .Height = CUInt(ps.PageHeight * 20),
                                       .Orient = If(ps.Orientation = Orientation.Landscape, W.PageOrientationValues.Landscape, W.PageOrientationValues.Portrait)},
                New W.PageMargin() With {.Left = CUInt(ps.LeftMargin * 20), .Right = CUInt(ps.RightMargin * 20),
                                         .Top = CInt(ps.TopMargin * 20), .Bottom = CInt(ps.BottomMargin * 20),
                                         .Header = 720UI, .Footer = 720UI, .Gutter = 0UI}))
            Using pkg As WordprocessingDocument = WordprocessingDocument.Create(fileName, DocumentFormat.OpenXml.WordprocessingDocumentType.Document)
                pkg.AddMainDocumentPart().Document = New W.Document(body)
            End Using
        End Sub

        Private Shared Function ToXml(ByVal par As Paragraph) As W.Paragraph
            Dim f As ParagraphFormat = par.ParagraphFormat
            Dim jc As W.JustificationValues
            Select Case f.Alignment
                Case ParagraphAlignment.Center : jc = W.JustificationValues.Center
                Case ParagraphAlignment.Right : jc = W.JustificationValues.Right
                Case ParagraphAlignment.Justify : jc = W.JustificationValues.Both
                Case ParagraphAlignment.Distributed : jc = W.JustificationValues.Distribute
                Case Else : jc = W.JustificationValues.Left
            End Select
            Dim ind As New W.Indentation() With {.Left = CStr(CInt(f.LeftIndent * 20))}
            If f.FirstLineIndent >= 0 Then
                ind.FirstLine = CStr(CInt(f.FirstLineIndent * 20))
            Else
                ind.Hanging = CStr(CInt(-f.FirstLineIndent * 20))
            End If
            ' StyleName and StyleIdentifier never reach the file here, so a paragraph set to
            ' Heading1 comes out with only its spacing, indents and alignment; in Aspose.Words
            ' setting them applies that built-in or named style.
            Dim xp As New W.Paragraph(New W.ParagraphProperties(
                New W.SpacingBetweenLines() With {.Before = CStr(CInt(f.SpaceBefore * 20)), .After = CStr(CInt(f.SpaceAfter * 20))},
                ind, New W.Justification() With {.Val = jc}))
            For Each r As Run In par.Runs
                Dim rp As New W.RunProperties(
                    New W.RunFonts() With {.Ascii = r.Font.Name, .HighAnsi = r.Font.Name, .ComplexScript = r.Font.Name})
                If r.Font.Bold Then rp.Append(New W.Bold())
                If r.Font.Italic Then rp.Append(New W.Italic())
                If Not r.Font.Color.IsEmpty Then
                    rp.Append(New W.Color() With {.Val = r.Font.Color.R.ToString("X2") & r.Font.Color.G.ToString("X2") & r.Font.Color.B.ToString("X2")})
                End If
                rp.Append(New W.FontSize() With {.Val = CStr(CInt(r.Font.Size * 2))})
                Dim xr As New W.Run(rp)
                If r.PageBreak Then
                    xr.Append(New W.Break() With {.Type = W.BreakValues.Page})
                Else
                    xr.Append(New W.Text(r.Text) With {.Space = DocumentFormat.OpenXml.SpaceProcessingModeValues.Preserve})
                End If
                xp.Append(xr)
            Next
            Return xp
        End Function
    End Class

    ''' <summary>
    ''' Writes at the end of the document. ParagraphFormat is the current paragraph's own; Font is
    ''' applied to each run written after it is set.
    ''' </summary>
    Public Class DocumentBuilder
        Private Doc As Document
        Private Bd As Body
        Private CurPar As Paragraph
        Public ReadOnly Font As New Font

        Public Sub New(ByVal doc As Document)
            Me.Doc = doc
            Bd = DirectCast(doc.ChildNodes(doc.ChildNodes.Count - 1), Section).Body
            CurPar = DirectCast(Bd.ChildNodes(Bd.ChildNodes.Count - 1), Paragraph)
        End Sub

        Public ReadOnly Property ParagraphFormat As ParagraphFormat
            Get
                Return CurPar.ParagraphFormat
            End Get
        End Property

        Public Sub Write(ByVal text As String)
            Dim r As Run = CurPar.AppendChild(New Run(Doc))
            r.Text = text
            r.Font = Font.Clone()
        End Sub

        ''' <summary>
        ''' Ends the current paragraph; the next one takes its format.
        ''' </summary>
        Public Sub Writeln(Optional ByVal text As String = "")
            If text <> "" Then Write(text)
            Dim par As New Paragraph(Doc)
            par.ParagraphFormat = CurPar.ParagraphFormat.Clone()
            Bd.ChildNodes.Insert(Bd.ChildNodes.IndexOf(CurPar) + 1, par)
            CurPar = par
        End Sub

        Public Sub InsertBreak(ByVal breakType As BreakType)
            CurPar.AppendChild(New Run(Doc)).PageBreak = True
        End Sub
    End Class

End Namespace
