' Stand-in for NetOffice's Excel API (NetOffice.ExcelApi) and the Excel behind it: a plain in-memory
' Excel with only the members the board calls. Cells hold a value and a font colour, merged areas
' are kept per sheet, rows are 15 points high and columns 48 points wide; a protected sheet refuses
' cell writes, merges and clears. Dispose releases nothing.
Imports System.Xml.Linq
Imports DocumentFormat.OpenXml.Packaging
Imports NetOffice.ExcelApi.Enums
Imports NetOffice.OfficeApi.Enums
Imports XlApp = Microsoft.Office.Interop.Excel

Namespace NetOffice
    Public MustInherit Class COMObject
        Implements IDisposable

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class
End Namespace

Namespace NetOffice.OfficeApi.Enums
    Public Enum MsoTriState
        msoTrue = -1
        msoFalse = 0
    End Enum

    Public Enum MsoScaleFrom
        msoScaleFromTopLeft = 0
    End Enum
End Namespace

Namespace NetOffice.ExcelApi.Enums
    Public Enum XlDirection
        xlUp = -4162
    End Enum

    Public Enum XlWindowState
        xlMinimized = -4140
    End Enum

    Public Enum XlFixedFormatType
        xlTypePDF = 0
    End Enum

    Public Enum XlFixedFormatQuality
        xlQualityStandard = 0
    End Enum
End Namespace

Namespace NetOffice.ExcelApi
    Public Class Application
        Inherits COMObject
        Implements XlApp.Application

        ''' <summary>The Excel that every view of it shares.</summary>
        Friend ReadOnly Root As Application
        Friend Clipboard As Shape
        Friend IsReady As Boolean = True
        Private Quitting As Boolean

        Public ReadOnly Property Workbooks As Workbooks
        Public ReadOnly Property ActiveWindow As New Window
        Public ReadOnly Property WorksheetFunction As New WorksheetFunction
        Public Property DisplayAlerts As Boolean = True
        Public Property PrintCommunication As Boolean = True
        Public Property ScreenUpdating As Boolean = True

        Public Sub New()
            Root = Me
            Workbooks = New Workbooks(Me)
        End Sub

        ''' <summary>A view of the same Excel as proxy.</summary>
        Public Sub New(parentObject As Object, proxy As XlApp.Application)
            Root = DirectCast(proxy, Application).Root
            Workbooks = Root.Workbooks
        End Sub

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.List.LastOrDefault()
            End Get
        End Property

        Public ReadOnly Property Ready As Boolean
            Get
                Return Root.IsReady
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return ActiveWorkbook.ActiveSheet.Selected
            End Get
        End Property

        Public WriteOnly Property CutCopyMode As Boolean
            Set(value As Boolean)
                If Not value Then Root.Clipboard = Nothing
            End Set
        End Property

        Public Function Intersect(Arg1 As Range, Arg2 As Range) As Range
            Dim top = Math.Max(Arg1.Row1, Arg2.Row1), bottom = Math.Min(Arg1.Row2, Arg2.Row2)
            Dim left = Math.Max(Arg1.Col1, Arg2.Col1), right = Math.Min(Arg1.Col2, Arg2.Col2)
            If Arg1.Sheet IsNot Arg2.Sheet OrElse top > bottom OrElse left > right Then Return Nothing
            Return New Range(Arg1.Sheet, top, left, bottom, right)
        End Function

        ''' <summary>Closes every book unsaved, each raising its BeforeClose.</summary>
        Public Sub Quit() Implements XlApp.Application.Quit
            If Root.Quitting Then Return
            Root.Quitting = True
            For Each book In Workbooks.List.ToList()
                book.Close(False)
            Next
            Root.Quitting = False
        End Sub
    End Class

    Public Class Window
        Inherits COMObject

        Public Property WindowState As XlWindowState
    End Class

    Public Class WorksheetFunction
        Inherits COMObject

        Public Function CountA(Arg1 As Range) As Double
            Return Arg1.Sheet.Values.Keys.Where(Function(k) Arg1.Contains(k.Item1, k.Item2)).Count()
        End Function
    End Class

    Public Class Workbooks
        Inherits COMObject

        Private ReadOnly App As Application
        Friend ReadOnly List As New List(Of Workbook)

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>Opens .xml (XML Spreadsheet 2003) and .xlsx; a file it cannot read throws.</summary>
        Public Function Open(filename As String) As Workbook
            Dim book As New Workbook(App, filename)
            List.Add(book)
            Return book
        End Function
    End Class

    Public Class Workbook
        Inherits COMObject

        Private Shared ReadOnly Ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"
        Friend ReadOnly App As Application
        Friend Customization As Microsoft.Office.Tools.Excel.WorkbookBase
        Private ReadOnly File As String
        ''' <summary>Every sheet in tab order: a Worksheet, or a Chart for a chart sheet.</summary>
        Friend ReadOnly Tabs As List(Of Object)
        Friend Active As Worksheet

        Public Property Saved As Boolean = True

        Friend Sub New(app As Application, file As String)
            Me.App = app
            Me.File = IO.Path.GetFullPath(file)
            Tabs = If(file.EndsWith(".xml", StringComparison.OrdinalIgnoreCase), LoadXml(), LoadXlsx())
            Active = SheetList.First()
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return IO.Path.GetFileName(File)
            End Get
        End Property

        Public ReadOnly Property Path As String
            Get
                Return IO.Path.GetDirectoryName(File)
            End Get
        End Property

        Friend ReadOnly Property SheetList As List(Of Worksheet)
            Get
                Return Tabs.OfType(Of Worksheet)().ToList()
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return New Sheets(Tabs)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return New Sheets(SheetList.Cast(Of Object)().ToList())
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return Active
            End Get
        End Property

        Private Function LoadXml() As List(Of Object)
            Dim result As New List(Of Object)
            For Each sheetX In XDocument.Load(File).Root.Elements(Ss + "Worksheet")
                Dim sheet As New Worksheet(Me, sheetX.Attribute(Ss + "Name").Value)
                Dim rowNo = 0
                For Each rowX In sheetX.Elements(Ss + "Table").Elements(Ss + "Row")
                    rowNo = If(CType(rowX.Attribute(Ss + "Index"), Integer?), rowNo + 1)
                    Dim colNo = 0
                    For Each cellX In rowX.Elements(Ss + "Cell")
                        colNo = If(CType(cellX.Attribute(Ss + "Index"), Integer?), colNo + 1)
                        Dim across = If(CType(cellX.Attribute(Ss + "MergeAcross"), Integer?), 0)
                        Dim down = If(CType(cellX.Attribute(Ss + "MergeDown"), Integer?), 0)
                        If cellX.Element(Ss + "Data") IsNot Nothing Then sheet.Values((rowNo, colNo)) = cellX.Element(Ss + "Data").Value
                        If across + down > 0 Then sheet.Merges.Add(New Range(sheet, rowNo, colNo, rowNo + down, colNo + across))
                        colNo += across
                    Next
                Next
                result.Add(sheet)
            Next
            Return result
        End Function

        Private Function LoadXlsx() As List(Of Object)
            Dim result As New List(Of Object)
            Using document = SpreadsheetDocument.Open(File, False)
                Dim bookPart = document.WorkbookPart
                Dim strings = bookPart.SharedStringTablePart?.SharedStringTable.ChildElements.Select(Function(s) s.InnerText).ToList()
                For Each sheetX In bookPart.Workbook.Sheets.Elements(Of DocumentFormat.OpenXml.Spreadsheet.Sheet)()
                    Dim part = TryCast(bookPart.GetPartById(sheetX.Id), WorksheetPart)
                    If part Is Nothing Then
                        result.Add(New Chart With {.Name = sheetX.Name})
                        Continue For
                    End If
                    ' Hidden and very hidden sheets both become simply not visible, since Visible
                    ' here is a Boolean. Excel's Visible is an XlSheetVisibility that tells the
                    ' two apart.
                    Dim sheet As New Worksheet(Me, sheetX.Name) With {.Visible = sheetX.State Is Nothing OrElse sheetX.State.InnerText = "visible"}
                    For Each cellX In part.Worksheet.Descendants(Of DocumentFormat.OpenXml.Spreadsheet.Cell)()
                        Dim value = If(cellX.CellValue?.Text, cellX.InnerText)
                        If cellX.DataType?.InnerText = "s" Then value = strings(CInt(value))
                        If value <> "" Then sheet.Values(Range.Parse(cellX.CellReference.Value)) = value
                    Next
                    If part.DrawingsPart IsNot Nothing Then
                        For Each anchor In part.DrawingsPart.WorksheetDrawing.ChildElements
                            ' Each drawing anchor becomes a 100 by 100 picture at the selected
                            ' cell, which is A1 on a freshly loaded sheet, whatever its real size,
                            ' position or kind. Excel keeps each shape's own geometry and type.
                            sheet.AddShape("Picture", 100, 100)
                        Next
                    End If
                    result.Add(sheet)
                Next
            End Using
            Return result
        End Function

        ''' <summary>Writes the book back as XML Spreadsheet 2003: sheets, values and merged areas.</summary>
        Public Sub Save()
            Dim workbookX As New XElement(Ss + "Workbook", New XAttribute(XNamespace.Xmlns + "ss", Ss.NamespaceName), New XAttribute("xmlns", Ss.NamespaceName))
            For Each sheet In SheetList
                Dim cells = sheet.Values.Keys.Union(sheet.Merges.Select(Function(m) (m.Row1, m.Col1))).OrderBy(Function(k) k.Item1).ThenBy(Function(k) k.Item2)
                Dim tableX As New XElement(Ss + "Table")
                For Each row In cells.GroupBy(Function(k) k.Item1)
                    Dim rowX As New XElement(Ss + "Row", New XAttribute(Ss + "Index", row.Key))
                    For Each key In row
                        Dim cellX As New XElement(Ss + "Cell", New XAttribute(Ss + "Index", key.Item2))
                        Dim merged = sheet.Merges.FirstOrDefault(Function(m) m.Row1 = key.Item1 AndAlso m.Col1 = key.Item2)
                        If merged IsNot Nothing Then
                            cellX.Add(New XAttribute(Ss + "MergeAcross", merged.Col2 - merged.Col1), New XAttribute(Ss + "MergeDown", merged.Row2 - merged.Row1))
                        End If
                        If sheet.Values.ContainsKey(key) Then cellX.Add(New XElement(Ss + "Data", New XAttribute(Ss + "Type", "String"), sheet.Values(key)))
                        rowX.Add(cellX)
                    Next
                    tableX.Add(rowX)
                Next
                workbookX.Add(New XElement(Ss + "Worksheet", New XAttribute(Ss + "Name", sheet.Name), tableX))
            Next
            ' The file is always written as XML Spreadsheet 2003 under its own name, and every
            ' value gets Type String whatever it holds. A book opened from .xlsx is therefore
            ' overwritten in that format, while Excel's Save keeps the format the book was opened
            ' in and types numbers as numbers.
            Call New XDocument(New XProcessingInstruction("mso-application", "progid=""Excel.Sheet"""), workbookX).Save(File)
            Saved = True
        End Sub

        ''' <summary>Raises BeforeClose; unless cancelled the book closes and its customization shuts down.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            Dim cancel As Boolean
            Customization?.RaiseBeforeClose(cancel)
            If cancel Then Return
            ' With SaveChanges omitted the book closes unsaved and without asking, and no cell
            ' write here ever clears Saved. Excel instead prompts when DisplayAlerts is on and the
            ' book has unsaved changes.
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            App.Workbooks.List.Remove(Me)
            Customization?.Shutdown()
        End Sub
    End Class

    Public Class Sheets
        Inherits COMObject
        Implements IEnumerable

        Private ReadOnly List As List(Of Object)

        Friend Sub New(list As List(Of Object))
            Me.List = list
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>A sheet by name or by 1-based number; a missing one throws.</summary>
        Default Public ReadOnly Property Item(index As Object) As Object
            Get
                If TypeOf index Is String Then
                    ' A name or number that matches no sheet throws InvalidOperationException
                    ' (from First) or ArgumentOutOfRangeException here, where Excel raises a COM
                    ' error.
                    Return List.First(Function(s) String.Equals(s.Name, CStr(index), StringComparison.OrdinalIgnoreCase))
                End If
                Return List(CInt(index) - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Worksheet
        Inherits COMObject
        Implements XlApp.Worksheet

        Friend ReadOnly Book As Workbook
        Friend ReadOnly Values As New Dictionary(Of (Integer, Integer), Object)
        Friend ReadOnly Colors As New Dictionary(Of (Integer, Integer), Integer)
        Friend ReadOnly Merges As New List(Of Range)
        Friend ReadOnly ShapeList As New List(Of Shape)
        Friend IsProtected As Boolean
        Friend Selected As Range
        Private LastShapeId As Integer

        Public Property Name As String Implements XlApp.Worksheet.Name
        Public Property Visible As Boolean = True
        Public ReadOnly Property PageSetup As New PageSetup

        Friend Sub New(book As Workbook, name As String)
            Me.Book = book
            Me.Name = name
            Selected = Cells(1, 1)
        End Sub

        Public Function Cells(row As Integer, column As Integer) As Range
            Return New Range(Me, row, column, row, column)
        End Function

        ''' <summary>An address such as "A1" or "A1:B2", or the block spanning two ranges.</summary>
        Public Function Range(Cell1 As Object, Optional Cell2 As Object = Nothing) As Range
            If TypeOf Cell1 Is String Then
                Dim parts = CStr(Cell1).Split(":"c)
                Dim first = ExcelApi.Range.Parse(parts(0)), last = ExcelApi.Range.Parse(parts.Last())
                Return New Range(Me, first.Item1, first.Item2, last.Item1, last.Item2)
            End If
            Dim a = DirectCast(Cell1, Range), b = DirectCast(If(Cell2, Cell1), Range)
            Return New Range(Me, Math.Min(a.Row1, b.Row1), Math.Min(a.Col1, b.Col1), Math.Max(a.Row2, b.Row2), Math.Max(a.Col2, b.Col2))
        End Function

        Public ReadOnly Property UsedRange As Range
            Get
                If Values.Count = 0 Then Return Cells(1, 1)
                Return New Range(Me, Values.Keys.Min(Function(k) k.Item1), Values.Keys.Min(Function(k) k.Item2),
                                 Values.Keys.Max(Function(k) k.Item1), Values.Keys.Max(Function(k) k.Item2))
            End Get
        End Property

        Public ReadOnly Property Shapes As Shapes
            Get
                Return New Shapes(Me)
            End Get
        End Property

        Public Function OLEObjects() As OLEObjects
            Return New OLEObjects(Me)
        End Function

        Friend Function AddShape(kind As String, width As Single, height As Single) As Shape
            LastShapeId += 1
            Dim shape As New Shape(Me) With {.Name = kind & " " & LastShapeId, .Top = Selected.Top, .Left = Selected.Left, .Width = width, .Height = height}
            ShapeList.Add(shape)
            Return shape
        End Function

        ''' <summary>Pastes what is on the clipboard as a picture of its size at the active cell.</summary>
        Public Sub PasteSpecial(Optional Format As Object = Nothing, Optional Link As Object = Nothing, Optional DisplayAsIcon As Object = Nothing)
            Dim copied = Book.App.Root.Clipboard
            If copied Is Nothing Then Throw New InvalidOperationException("Nothing to paste.")
            ' Format, Link and DisplayAsIcon are ignored, so what was copied always comes back as
            ' a picture of the copied shape's size. Excel pastes in the requested format.
            AddShape("Picture", copied.Width, copied.Height)
        End Sub

        Public Sub Protect()
            IsProtected = True
        End Sub

        ''' <summary>The board's sheets are protected without a password, so any password opens them.</summary>
        Public Sub Unprotect(Optional Password As Object = Nothing)
            IsProtected = False
        End Sub

        Friend Sub CheckUnprotected()
            If IsProtected Then Throw New InvalidOperationException("The sheet '" & Name & "' is protected.")
        End Sub

        Public Sub Activate()
            Dim old = Book.ActiveSheet
            If old Is Me Then Return
            Book.Customization?.RaiseSheetDeactivate(old)
            Book.Active = Me
            Book.Customization?.RaiseSheetActivate(Me)
        End Sub

        ''' <summary>Raises SheetBeforeDelete, removes the sheet and activates the next one.</summary>
        Public Sub Delete() Implements XlApp.Worksheet.Delete
            ' DisplayAlerts is not consulted, so no confirmation is asked as Excel does when it is
            ' on. Nothing stops the last sheet from being deleted, which Excel refuses.
            Book.Customization?.RaiseSheetBeforeDelete(Me)
            Dim index = Book.Tabs.IndexOf(Me)
            Book.Tabs.RemoveAt(index)
            If Book.Active Is Me Then
                Book.Active = Book.Tabs(Math.Min(index, Book.Tabs.Count - 1))
                Book.Customization?.RaiseSheetActivate(Book.Active)
            End If
        End Sub

        ''' <summary>Writes a one-page placeholder PDF: rendering is not rebuilt.</summary>
        Public Sub ExportAsFixedFormat([Type] As XlFixedFormatType, Filename As String, Optional Quality As XlFixedFormatQuality = 0,
                                       Optional IncludeDocProperties As Boolean = True, Optional OpenAfterPublish As Boolean = False)
            PlaceholderPdf.Write(Filename)
        End Sub
    End Class

    Public Class Chart
        Inherits COMObject

        Public Property Name As String
    End Class

    Public Class PageSetup
        Inherits COMObject

        Public Property PrintArea As String = ""
        Public Property Zoom As Object = 100
        Public Property FitToPagesWide As Object = 1
        Public Property FitToPagesTall As Object = 1
    End Class

    Public Class Range
        Inherits COMObject
        Implements XlApp.Range

        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly Row1, Col1, Row2, Col2 As Integer

        Friend Sub New(sheet As Worksheet, row1 As Integer, col1 As Integer, row2 As Integer, col2 As Integer)
            Me.Sheet = sheet
            Me.Row1 = row1
            Me.Col1 = col1
            Me.Row2 = row2
            Me.Col2 = col2
        End Sub

        ''' <summary>Row and column numbers of an address such as "CF12".</summary>
        Friend Shared Function Parse(address As String) As (Integer, Integer)
            Dim letters = address.TakeWhile(Function(ch) Char.IsLetter(ch)).ToArray()
            Dim column = letters.Aggregate(0, Function(n, ch) n * 26 + Asc(Char.ToUpperInvariant(ch)) - 64)
            Return (CInt(address.Substring(letters.Length)), column)
        End Function

        Friend Function Contains(row As Integer, column As Integer) As Boolean
            Return row >= Row1 AndAlso row <= Row2 AndAlso column >= Col1 AndAlso column <= Col2
        End Function

        Public ReadOnly Property Row As Integer Implements XlApp.Range.Row
            Get
                Return Row1
            End Get
        End Property

        Public ReadOnly Property Column As Integer Implements XlApp.Range.Column
            Get
                Return Col1
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return (Row2 - Row1 + 1) * (Col2 - Col1 + 1)
            End Get
        End Property

        ''' <summary>The index-th cell, counted along the rows.</summary>
        Default Public ReadOnly Property Item(index As Integer) As Range
            Get
                Dim width = Col2 - Col1 + 1
                Return Sheet.Cells(Row1 + (index - 1) \ width, Col1 + (index - 1) Mod width)
            End Get
        End Property

        Public ReadOnly Property Top As Single
            Get
                Return (Row1 - 1) * 15
            End Get
        End Property

        Public ReadOnly Property Left As Single
            Get
                Return (Col1 - 1) * 48
            End Get
        End Property

        Public Property Value As Object
            Get
                ' Only the top-left cell is read, even for a multi-cell range, where Excel returns
                ' a two-dimensional array of all the values.
                Dim result As Object = Nothing
                Sheet.Values.TryGetValue((Row1, Col1), result)
                Return result
            End Get
            Set(value As Object)
                Sheet.CheckUnprotected()
                Store(value)
            End Set
        End Property

        ''' <summary>Writes every cell of the range, whatever the protection.</summary>
        Friend Sub Store(value As Object)
            For Each key In Keys()
                If value Is Nothing OrElse value.ToString() = "" Then Sheet.Values.Remove(key) Else Sheet.Values(key) = value
            Next
        End Sub

        Private Function Keys() As IEnumerable(Of (Integer, Integer))
            Return From r In Enumerable.Range(Row1, Row2 - Row1 + 1) From c In Enumerable.Range(Col1, Col2 - Col1 + 1) Select (r, c)
        End Function

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Friend Sub SetColor(color As Integer)
            Sheet.CheckUnprotected()
            For Each key In Keys()
                Sheet.Colors(key) = color
            Next
        End Sub

        ''' <summary>The nearest non-empty cell above in the column, or row 1.</summary>
        Public Function [End](Direction As XlDirection) As Range
            ' Direction is ignored, so the search always runs upward to the nearest non-empty cell
            ' above, whether or not the start cell is filled. Excel's End honours all four
            ' directions. From a filled cell whose neighbour above is filled, Excel goes to the
            ' top of that contiguous block rather than to the next cell up.
            Dim above = Sheet.Values.Keys.Where(Function(k) k.Item2 = Col1 AndAlso k.Item1 < Row1).Select(Function(k) k.Item1)
            Return Sheet.Cells(above.DefaultIfEmpty(1).Max(), Col1)
        End Function

        Public Sub [Select]()
            Sheet.Selected = Me
        End Sub

        Public Sub ClearContents()
            Sheet.CheckUnprotected()
            Store(Nothing)
        End Sub

        Public Sub Merge()
            ' Values outside the top-left cell stay in place here, whereas Excel keeps only the
            ' upper-left value of a merged area.
            UnMerge()
            Sheet.Merges.Add(Me)
        End Sub

        Public Sub UnMerge()
            Sheet.CheckUnprotected()
            Sheet.Merges.RemoveAll(Function(m) Sheet.Book.App.Intersect(m, Me) IsNot Nothing)
        End Sub

        ''' <summary>Copies values and font colours to the block starting at Destination.</summary>
        Public Sub Copy(Destination As Range)
            Destination.Sheet.CheckUnprotected()
            For Each key In Keys().ToList()
                Dim target = (key.Item1 - Row1 + Destination.Row1, key.Item2 - Col1 + Destination.Col1)
                Dim cellValue As Object = Nothing
                If Sheet.Values.TryGetValue(key, cellValue) Then Destination.Sheet.Values(target) = cellValue Else Destination.Sheet.Values.Remove(target)
                Dim color As Integer
                If Sheet.Colors.TryGetValue(key, color) Then Destination.Sheet.Colors(target) = color Else Destination.Sheet.Colors.Remove(target)
            Next
        End Sub
    End Class

    Public Class Font
        Inherits COMObject

        Private ReadOnly Range As Range

        Friend Sub New(range As Range)
            Me.Range = range
        End Sub

        Public Property Color As Object
            Get
                ' A range with mixed colours still reports its top-left cell here, where Excel
                ' returns Null.
                Dim result As Integer
                Range.Sheet.Colors.TryGetValue((Range.Row1, Range.Col1), result)
                Return CDbl(result)
            End Get
            Set(value As Object)
                Range.SetColor(CInt(value))
            End Set
        End Property
    End Class

    Public Class Shapes
        Inherits COMObject

        Private ReadOnly Sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Sheet.ShapeList.Count
            End Get
        End Property

        ''' <summary>A shape by name or by 1-based number; a missing one throws.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Shape
            Get
                If TypeOf Index Is String Then Return Sheet.ShapeList.First(Function(s) s.Name = CStr(Index))
                Return Sheet.ShapeList(CInt(Index) - 1)
            End Get
        End Property
    End Class

    Public Class Shape
        Inherits COMObject

        Private ReadOnly Sheet As Worksheet

        Public Property Name As String
        Public Property Top As Single
        Public Property Left As Single
        Public Property Width As Single
        Public Property Height As Single
        Public ReadOnly Property Line As New LineFormat

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        Public Sub Delete()
            Sheet.ShapeList.Remove(Me)
        End Sub

        Public Sub Copy()
            Sheet.Book.App.Root.Clipboard = Me
        End Sub

        Public Sub ScaleWidth(Factor As Single, RelativeToOriginalSize As MsoTriState, Optional Scale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            ' RelativeToOriginalSize and Scale are ignored, so the factor always multiplies the
            ' current width. Two calls with 0.5 leave a quarter of the width, while in Excel
            ' msoTrue scales from the original size and would leave half.
            Width *= Factor
        End Sub

        Public Sub ScaleHeight(Factor As Single, RelativeToOriginalSize As MsoTriState, Optional Scale As MsoScaleFrom = MsoScaleFrom.msoScaleFromTopLeft)
            ' Height is scaled the same way, from its current value, whatever
            ' RelativeToOriginalSize says.
            Height *= Factor
        End Sub
    End Class

    Public Class LineFormat
        Inherits COMObject

        Public Property Visible As MsoTriState = MsoTriState.msoTrue
        Public ReadOnly Property ForeColor As New ColorFormat
        Public Property Transparency As Single
        Public Property Weight As Single = 0.75
    End Class

    Public Class ColorFormat
        Inherits COMObject

        Public Property RGB As Integer
        Public Property TintAndShade As Single
    End Class

    Public Class OLEObjects
        Inherits COMObject

        Private ReadOnly Sheet As Worksheet

        Friend Sub New(sheet As Worksheet)
            Me.Sheet = sheet
        End Sub

        ''' <summary>Embeds an existing file as an "Object N" shape of a page's size at the active cell.</summary>
        Public Function Add(Optional ClassType As Object = Nothing, Optional Filename As Object = Nothing,
                            Optional Link As Object = Nothing, Optional DisplayAsIcon As Object = Nothing) As OLEObject
            If Not IO.File.Exists(CStr(Filename)) Then Throw New IO.FileNotFoundException("Cannot embed the file.", CStr(Filename))
            Return New OLEObject(Sheet.AddShape("Object", 400, 560))
        End Function
    End Class

    Public Class OLEObject
        Inherits COMObject

        Private ReadOnly Shape As Shape

        Friend Sub New(shape As Shape)
            Me.Shape = shape
        End Sub

        Public Property Name As String
            Get
                Return Shape.Name
            End Get
            Set(value As String)
                Shape.Name = value
            End Set
        End Property
    End Class
End Namespace
