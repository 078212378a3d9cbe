' Stand-in for NetOffice's Word and PowerPoint APIs (NetOffice.WordApi, NetOffice.PowerPointApi):
' a document is read with DocumentFormat.OpenXml when it is opened, and one it cannot read throws; its
' pages are counted then (Word: explicit page breaks plus one; PowerPoint: slides), and each export
' writes a one-page placeholder PDF.
Imports DocumentFormat.OpenXml.Packaging
Imports NetOffice.OfficeApi.Enums
Imports NetOffice.PowerPointApi.Enums
Imports NetOffice.WordApi.Enums

Namespace NetOffice.WordApi.Enums
    Public Enum WdWindowState
        wdWindowStateMinimize = 2
    End Enum

    Public Enum WdInformation
        wdNumberOfPagesInDocument = 4
    End Enum

    Public Enum WdExportFormat
        wdExportFormatPDF = 17
    End Enum

    Public Enum WdExportOptimizeFor
        wdExportOptimizeForPrint = 0
    End Enum

    Public Enum WdExportRange
        wdExportFromTo = 3
    End Enum

    Public Enum WdExportItem
        wdExportDocumentContent = 0
    End Enum

    Public Enum WdExportCreateBookmarks
        wdExportCreateHeadingBookmarks = 1
    End Enum
End Namespace

Namespace NetOffice.WordApi
    Public Class Application
        Inherits COMObject

        Public Property Visible As Boolean
        Public Property WindowState As WdWindowState
        Public Property ActiveDocument As Document
        Public ReadOnly Property Documents As Documents

        Public Sub New(parentObject As Object, proxy As Microsoft.Office.Interop.Word.Application)
            Documents = New Documents(Me)
        End Sub

        Public Sub Quit()
        End Sub
    End Class

    Public Class Documents
        Inherits COMObject

        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                ' This stub gives 1 once any document has been opened and 0 before that, even
                ' after Close, whose body is empty here; Word's Documents.Count is the number of
                ' documents open at the time.
                Return If(App.ActiveDocument Is Nothing, 0, 1)
            End Get
        End Property

        Public Function Open(FileName As Object, Optional ConfirmConversions As Object = Nothing, Optional [ReadOnly] As Object = Nothing) As Document
            Using file = WordprocessingDocument.Open(CStr(FileName), False)
                App.ActiveDocument = New Document(file.MainDocumentPart.Document.Descendants(Of DocumentFormat.OpenXml.Wordprocessing.Break)().
                    Count(Function(b) b.Type?.InnerText = "page") + 1)
            End Using
            Return App.ActiveDocument
        End Function
    End Class

    Public Class Document
        Inherits COMObject

        Friend ReadOnly Pages As Integer

        Friend Sub New(pages As Integer)
            Me.Pages = pages
        End Sub

        Public Function Range() As Range
            Return New Range(Me)
        End Function

        Public Sub ExportAsFixedFormat(OutputFileName As String, ExportFormat As WdExportFormat, OpenAfterExport As Boolean,
                                       OptimizeFor As WdExportOptimizeFor, Range As WdExportRange, From As Integer, [To] As Integer,
                                       Item As WdExportItem, IncludeDocProps As Boolean, KeepIRM As Boolean,
                                       CreateBookmarks As WdExportCreateBookmarks, DocStructureTags As Boolean,
                                       BitmapMissingFonts As Boolean, UseISO19005_1 As Boolean)
            ' From, To, Range and the other options are ignored, so a one-page range gives the
            ' same file as the whole document, whereas Word exports only the pages asked for.
            PlaceholderPdf.Write(OutputFileName)
        End Sub

        Public Sub Close(Optional SaveChanges As Object = Nothing)
        End Sub
    End Class

    Public Class Range
        Inherits COMObject

        Private ReadOnly Document As Document

        Friend Sub New(document As Document)
            Me.Document = document
        End Sub

        Public Function Information([Type] As WdInformation) As Object
            ' The Type argument is ignored and the page count comes back for any request, whereas
            ' Word's Range.Information answers differently for each WdInformation value.
            Return Document.Pages
        End Function
    End Class
End Namespace

Namespace NetOffice.PowerPointApi.Enums
    Public Enum PpWindowState
        ppWindowMinimized = 2
    End Enum

    Public Enum PpFixedFormatType
        ppFixedFormatTypePDF = 2
    End Enum

    Public Enum PpPrintRangeType
        ppPrintSlideRange = 4
    End Enum
End Namespace

Namespace NetOffice.PowerPointApi
    Public Class Application
        Inherits COMObject

        Public Property WindowState As PpWindowState
        Public Property Visible As MsoTriState
        Public ReadOnly Property Presentations As New Presentations
        Public ReadOnly Property ActiveWindow As New DocumentWindow

        Public Sub New(parentObject As Object, proxy As Microsoft.Office.Interop.PowerPoint.Application)
        End Sub

        Public Sub Quit()
        End Sub
    End Class

    Public Class DocumentWindow
        Inherits COMObject

        Public Property WindowState As PpWindowState
    End Class

    Public Class Presentations
        Inherits COMObject

        Public Function Open(FileName As String) As Presentation
            Using document = PresentationDocument.Open(FileName, False)
                Return New Presentation With {.Slides = New Slides With {.Count = document.PresentationPart.SlideParts.Count()}}
            End Using
        End Function
    End Class

    Public Class Presentation
        Inherits COMObject

        Public Property Saved As MsoTriState
        Public Property Slides As Slides
        Public ReadOnly Property PrintOptions As New PrintOptions

        Public Sub ExportAsFixedFormat(Path As String, FixedFormatType As PpFixedFormatType, Optional Intent As Object = Nothing,
                                       Optional FrameSlides As Object = Nothing, Optional HandoutOrder As Object = Nothing,
                                       Optional OutputType As Object = Nothing, Optional PrintHiddenSlides As Object = Nothing,
                                       Optional PrintRange As PrintRange = Nothing, Optional RangeType As PpPrintRangeType = PpPrintRangeType.ppPrintSlideRange)
            PlaceholderPdf.Write(Path)
        End Sub

        Public Sub Close()
        End Sub
    End Class

    Public Class Slides
        Inherits COMObject

        Public Property Count As Integer
    End Class

    Public Class PrintOptions
        Inherits COMObject

        Public ReadOnly Property Ranges As New PrintRanges
    End Class

    Public Class PrintRanges
        Inherits COMObject

        Private ReadOnly List As New List(Of PrintRange)

        Public Sub ClearAll()
            List.Clear()
        End Sub

        ''' <summary>
        ''' Start and End are not kept, so the returned range holds no slides, whereas PowerPoint's
        ''' range holds the slide numbers given.
        ''' </summary>
        Public Function Add(Start As Integer, [End] As Integer) As PrintRange
            List.Add(New PrintRange)
            Return List.Last()
        End Function
    End Class

    Public Class PrintRange
        Inherits COMObject
    End Class
End Namespace

Namespace NetOffice
    ''' <summary>Writes a valid blank one-page PDF in place of a rendered page.</summary>
    Friend Module PlaceholderPdf
        Friend Sub Write(path As String)
            Dim objects = {"<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
                           "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] >>"}
            Dim pdf As New Text.StringBuilder("%PDF-1.4" & vbLf)
            Dim offsets As New List(Of Integer)
            For n = 1 To objects.Length
                offsets.Add(pdf.Length)
                pdf.Append($"{n} 0 obj{vbLf}{objects(n - 1)}{vbLf}endobj{vbLf}")
            Next
            Dim xref = pdf.Length
            pdf.Append($"xref{vbLf}0 {objects.Length + 1}{vbLf}0000000000 65535 f {vbLf}")
            For Each offset In offsets
                pdf.Append($"{offset:D10} 00000 n {vbLf}")
            Next
            pdf.Append($"trailer{vbLf}<< /Size {objects.Length + 1} /Root 1 0 R >>{vbLf}startxref{vbLf}{xref}{vbLf}%%EOF{vbLf}")
            IO.File.WriteAllText(path, pdf.ToString(), Text.Encoding.ASCII)
        End Sub
    End Module
End Namespace
