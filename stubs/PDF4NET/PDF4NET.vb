' Stand-in for O2S.Components.PDF4NET, which no package registry serves. It hands on to PdfPig:
' page count and page size, text drawn on pages (Helvetica for every face) and the merge of files.
' Form flattening and compression, which PdfPig does not offer, are plain: they change nothing.
Imports Pig = UglyToad.PdfPig
Imports UglyToad.PdfPig.Core
Imports UglyToad.PdfPig.Fonts.Standard14Fonts
Imports UglyToad.PdfPig.Writer

Namespace O2S.Components.PDF4NET
    Public Class PDFDocument
        Implements IDisposable

        Private ReadOnly Source As Byte()
        Public ReadOnly Pages As New List(Of PDFPage)
        Public ReadOnly Form As New PDFForm
        Public Property UseCompression As Boolean

        Public Sub New(ByVal fileName As String)
            Source = IO.File.ReadAllBytes(fileName)
            Using document = Pig.PdfDocument.Open(Source)
                For Each page In document.GetPages()
                    Pages.Add(New PDFPage(page.Width, page.Height))
                Next
            End Using
        End Sub

        Public ReadOnly Property PageWidth As Double
            Get
                Return Pages(0).Width
            End Get
        End Property

        Public ReadOnly Property PageHeight As Double
            Get
                Return Pages(0).Height
            End Get
        End Property

        ''' <summary>
        ''' Writes the pages again with the text drawn on their canvases; PDF4NET's origin is the
        ''' top left corner, so each line is placed from the top of its page.
        ''' </summary>
        Public Sub SaveToFile(ByVal fileName As String)
            Using document = Pig.PdfDocument.Open(Source), builder As New PdfDocumentBuilder()
                Dim fonts As New Dictionary(Of Standard14Font, PdfDocumentBuilder.AddedFont)
                For i As Integer = 0 To Pages.Count - 1
                    Dim page As PdfPageBuilder = builder.AddPage(document, i + 1)
                    For Each line In Pages(i).Canvas.Lines
                        If Not fonts.ContainsKey(line.Font.Standard14) Then fonts(line.Font.Standard14) = builder.AddStandard14Font(line.Font.Standard14)
                        page.SetTextAndFillColor(line.Color.Red, line.Color.Green, line.Color.Blue)
                        page.AddText(line.Text, line.Font.Size, New PdfPoint(line.X, Pages(i).Height - line.Y - line.Font.Size), fonts(line.Font.Standard14))
                    Next
                Next
                IO.File.WriteAllBytes(fileName, builder.Build())
            End Using
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class PDFForm
        Public Sub FlattenFormFields()
        End Sub
    End Class

    Public Class PDFPage
        Public ReadOnly Width As Double
        Public ReadOnly Height As Double
        Public ReadOnly Canvas As New PDFCanvas

        Friend Sub New(ByVal width As Double, ByVal height As Double)
            Me.Width = width
            Me.Height = height
        End Sub
    End Class

    Public Class PDFCanvas
        Friend ReadOnly Lines As New List(Of (Text As String, Font As Graphics.PDFFont, Color As Graphics.PDFColor, X As Double, Y As Double))

        ''' <summary>
        ''' The pen is dropped and only the brush colour is kept, so text is filled but never
        ''' outlined, unlike PDF4NET, where a pen given to DrawText strokes the glyph outlines.
        ''' </summary>
        Public Sub DrawText(ByVal text As String, ByVal font As Graphics.PDFFont, ByVal pen As Graphics.PDFPen, ByVal brush As Graphics.PDFBrush, ByVal x As Double, ByVal y As Double)
            Lines.Add((text, font, brush.Color, x, y))
        End Sub
    End Class
End Namespace

Namespace O2S.Components.PDF4NET.PDFFile
    Public Class PDFFile
        Public Shared Sub MergeFiles(ByVal destinationFile As String, ByVal sourceFiles As String())
            IO.File.WriteAllBytes(destinationFile, PdfMerger.Merge(sourceFiles))
        End Sub
    End Class
End Namespace

Namespace O2S.Components.PDF4NET.Graphics
    Public Enum FontFace
        Arial
    End Enum

    Public Class PDFColor
        Public ReadOnly Red, Green, Blue As Byte

        Public Sub New(ByVal red As Byte, ByVal green As Byte, ByVal blue As Byte)
            Me.Red = red
            Me.Green = green
            Me.Blue = blue
        End Sub
    End Class

    Public Class PDFPen
        Public Sub New()
        End Sub

        Public Sub New(ByVal color As PDFColor, ByVal width As Double)
        End Sub
    End Class

    Public Class PDFBrush
        Public ReadOnly Color As New PDFColor(0, 0, 0)

        Public Sub New()
        End Sub

        Public Sub New(ByVal color As PDFColor)
            Me.Color = color
        End Sub
    End Class

    Public Class PDFFont
        Public ReadOnly Size As Double
        Public Property Bold As Boolean

        Public Sub New(ByVal face As FontFace, ByVal size As Double)
            Me.Size = size
        End Sub

        Friend ReadOnly Property Standard14 As Standard14Font
            Get
                Return If(Bold, Standard14Font.HelveticaBold, Standard14Font.Helvetica)
            End Get
        End Property

        Public ReadOnly Property Metrics As Pig.Fonts.AdobeFontMetrics.AdobeFontMetrics
            Get
                Return Pig.Fonts.Standard14Fonts.Standard14.GetAdobeFontMetrics(Standard14)
            End Get
        End Property

        ''' <summary>
        ''' The width of the text in points at this font's size.
        ''' </summary>
        Public Function MeasureString(ByVal text As String) As Double
            Using builder As New PdfDocumentBuilder()
                Dim letters = builder.AddPage(612, 792).MeasureText(text, Size, New PdfPoint(0, 0), builder.AddStandard14Font(Standard14))
                If letters.Count = 0 Then Return 0
                Return letters(letters.Count - 1).EndBaseLine.X
            End Using
        End Function
    End Class
End Namespace
