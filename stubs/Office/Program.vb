' The stand-in Excel program (Office.exe BOOK CUSTOMIZATION.dll): opens the book, loads the
' customization as the VSTO runtime does, then reads typed commands, one at a time, each a user's
' action in Excel that raises the workbook's events. What a handler throws is printed and the
' program goes on; it ends with its last book.
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.VisualStudio.Tools.Applications.Runtime
Imports Excel = NetOffice.ExcelApi

Public Class ExcelSession
    Public ReadOnly App As New Excel.Application
    Public ReadOnly Book As Excel.Workbook

    Public Sub New(bookPath As String, customization As Reflection.Assembly)
        Book = App.Workbooks.Open(bookPath)
        Dim startup = customization.GetTypes().First(Function(t) t.IsDefined(GetType(StartupObjectAttribute), False))
        DirectCast(Activator.CreateInstance(startup, New Object() {New Factory(Book), Nothing}), WorkbookBase).Start()
    End Sub

    Public ReadOnly Property Ended As Boolean
        Get
            Return App.Workbooks.Count = 0
        End Get
    End Property

    ''' <summary>Runs one command: sheet, select, type, edit, dblclick, rclick, rename, add, copy, delete, show or close.</summary>
    Public Sub Run(command As String)
        App.IsReady = True
        Dim words = command.Trim().Split(New Char() {" "c}, 2)
        Dim rest = If(words.Length > 1, words(1), "")
        Dim sheet = Book.ActiveSheet
        Dim cancel As Boolean
        Try
            Select Case words(0)
                Case "sheet"
                    Book.Sheets(rest).Activate()
                Case "select"
                    sheet.Range(rest).Select()
                Case "type"
                    Dim parts = rest.Split(New Char() {" "c}, 2)
                    Dim target = sheet.Range(parts(0))
                    ' Store bypasses protection, so typing succeeds on a protected sheet, where
                    ' Excel refuses edits to locked cells.
                    target.Store(If(parts.Length > 1, parts(1), ""))
                    Book.Customization?.RaiseSheetChange(sheet, target)
                Case "edit"
                    sheet.Range(rest).Select()
                    App.IsReady = False
                Case "dblclick"
                    Book.Customization?.RaiseSheetBeforeDoubleClick(sheet, sheet.Range(rest), cancel)
                Case "rclick"
                    Book.Customization?.RaiseSheetBeforeRightClick(sheet, sheet.Range(rest), cancel)
                Case "rename"
                    ' Any name is accepted here, duplicates included, while Excel rejects a name
                    ' already used by another sheet.
                    sheet.Name = rest
                Case "add"
                    Dim n = 1
                    Do While Book.SheetList.Any(Function(s) s.Name = "Sheet" & n)
                        n += 1
                    Loop
                    AddSheet(New Excel.Worksheet(Book, "Sheet" & n), True)
                Case "copy"
                    ' The copy starts empty, where a sheet copied in Excel keeps the source
                    ' sheet's contents.
                    AddSheet(New Excel.Worksheet(Book, sheet.Name & " (2)"), False)
                Case "delete"
                    sheet.Delete()
                Case "show"
                    Show()
                Case "close"
                    Book.Close()
                Case Else
                    Console.WriteLine("unknown command: " & words(0))
            End Select
        Catch ex As Exception
            Console.WriteLine("error: " & ex.Message)
        End Try
    End Sub

    ''' <summary>The + tab or a manual copy: the new sheet goes after the active one and becomes active.</summary>
    Private Sub AddSheet(added As Excel.Worksheet, isNew As Boolean)
        Dim old = Book.ActiveSheet
        Book.Customization?.RaiseSheetDeactivate(old)
        Book.Tabs.Insert(Book.Tabs.IndexOf(old) + 1, added)
        Book.Active = added
        If isNew Then Book.Customization?.RaiseNewSheet(added)
        If Book.SheetList.Contains(added) Then Book.Customization?.RaiseSheetActivate(added)
    End Sub

    Private Sub Show()
        Dim sheet = Book.ActiveSheet
        Console.WriteLine("sheets: " & String.Join(" | ", Book.SheetList.Select(Function(s) If(s Is sheet, "[" & s.Name & "]", s.Name))))
        For Each cell In sheet.Values.OrderBy(Function(c) c.Key.Item1).ThenBy(Function(c) c.Key.Item2)
            Dim color As Integer
            sheet.Colors.TryGetValue(cell.Key, color)
            Console.WriteLine($"{Address(cell.Key.Item1, cell.Key.Item2)} = {cell.Value} (colour {color:X6})")
        Next
        For Each merged In sheet.Merges
            Console.WriteLine($"merged {Address(merged.Row1, merged.Col1)}:{Address(merged.Row2, merged.Col2)}")
        Next
        For Each shape In sheet.ShapeList
            Console.WriteLine($"shape {shape.Name} top {shape.Top} left {shape.Left} width {shape.Width} height {shape.Height}")
        Next
    End Sub

    Private Shared Function Address(row As Integer, column As Integer) As String
        Dim letters = ""
        Do While column > 0
            letters = Chr(65 + (column - 1) Mod 26) & letters
            column = (column - 1) \ 26
        Loop
        Return letters & row
    End Function
End Class

Module Program
    <STAThread>
    Sub Main(args As String())
        Application.SetUnhandledExceptionMode(UnhandledExceptionMode.CatchException)
        AddHandler Application.ThreadException, Sub(sender, e) Console.WriteLine("error: " & e.Exception.Message)
        Dim session As New ExcelSession(args(0), Reflection.Assembly.LoadFrom(args(1)))
        Dim ui As New Control
        ui.CreateControl()
        Dim reader As New Threading.Thread(
            Sub()
                Dim line = If(session.Ended, Nothing, Console.ReadLine())
                Do While line IsNot Nothing
                    Dim command = line
                    ui.Invoke(Sub() session.Run(command))
                    line = If(session.Ended, Nothing, Console.ReadLine())
                Loop
                ui.BeginInvoke(Sub() Application.ExitThread())
            End Sub) With {.IsBackground = True}
        reader.Start()
        Application.Run()
    End Sub
End Module
