Imports System.Runtime.InteropServices
Imports NetOffice.ExcelApi.Enums

''' <summary>
''' The board's sheet names, layout, shared state and helpers.
''' </summary>
Friend Module SharedCommonClass

    ' The fixed sheets, in the order SetSheetNameCollection checks them.
    Friend Const ShtUsage As String = "使い方"
    Friend Const ShtMake As String = "作成"
    Friend Const ShtWeather As String = "天気予報"
    Friend Const ShtWeekly As String = "週間天気予報"
    Friend Const ShtBlank As String = "ブランク"
    Friend Const NfixSheets As Integer = 5

    ' Content sheets: the slide area, and the PDF page names in column CD from row 5, one every
    ' 3 rows; the picture of a page goes to column CF.
    Friend Const DispRange As String = "A1:AD30"
    Friend Const PdfCol As Integer = 82
    Friend Const PdfRow As Integer = 5
    Friend Const PdfStep As Integer = 3
    Friend Const MaxRows As Integer = 1048576

    ' ShtMake: the slide list in column B from row 5, the weather area in D2, the sheet-name table
    ' in column H and the region table in columns L to O, both from row 3; the licence is in L1.
    Friend Const MakeStCol As Integer = 2
    Friend Const MakeStRow As Integer = 5
    Friend Const MakeRangeRegion As String = "D2"
    Friend Const ShtDispStRow As Integer = 3
    Private Const ShtDispStCol As Integer = 8
    Friend Const RegionStCol As Integer = 12
    Friend Const NumRegion As Integer = 11

    Friend Const WaitTime100 As Integer = 100
    Friend Const WaitTime300 As Integer = 300
    Friend ReadOnly SubDirData As String = IO.Path.DirectorySeparatorChar & "Data"

    Friend Structure RegionInfo
        Public RegionName As String
        Public Jurisdiction As String
        Public NumPref As Integer
        ''' <summary>The issuing offices, aligned with the region's names.</summary>
        Public LMO() As String
    End Structure

    Friend MyApp As NetOffice.ExcelApi.Application
    Friend MyBook As NetOffice.ExcelApi.Workbook
    Friend RegionTable() As RegionInfo
    Friend RegionNo() As Integer
    Friend PrefNameArray() As String
    Friend NumPrefName As Integer
    Friend LicenseOK As Boolean
    Friend ClientContent As System.Net.Http.HttpClient
    Friend XmlNamSpcT As System.Xml.XmlNamespaceManager
    Friend XmlNamSpcW As System.Xml.XmlNamespaceManager
    Friend Batch As Boolean
    Friend MsgBatch As String = ""
    Friend QuitForced As Boolean
    Friend ExcelWindowHandle As IntPtr
    Friend ButtonEventCollection As Collection
    Friend InstMenuMake As MenuOfMakeSheetForm
    Friend InstMenuEach As MenuOfEachSheetForm
    Friend SheetNameCollection As Collection
    Friend DeActivatedSheetName As String = ""

    ''' <summary>
    ''' Shows a message box; in batch mode the text is collected in MsgBatch instead and OK is
    ''' returned.
    ''' </summary>
    Friend Function MessageOut(text As String, buttons As MessageBoxButtons, caption As String, icon As MessageBoxIcon) As DialogResult
        If Batch Then
            MsgBatch &= text & vbCrLf
            Return DialogResult.OK
        End If
        Return MessageBox.Show(text, caption, buttons, icon)
    End Function

    Friend Sub ProtectSheet(sheetName As String)
        Dim netSheet As NetOffice.ExcelApi.Worksheet = MyBook.Sheets(sheetName)
        netSheet.Protect()
        netSheet.Dispose()
    End Sub

    Friend Sub UnprotectSheet(sheetName As String, password As String)
        Dim netSheet As NetOffice.ExcelApi.Worksheet = MyBook.Sheets(sheetName)
        netSheet.Unprotect(password)
        netSheet.Dispose()
    End Sub

    Friend Sub StartSpeedup()
        MyApp.ScreenUpdating = False
    End Sub

    Friend Sub EndSpeedup()
        MyApp.ScreenUpdating = True
    End Sub

    ''' <summary>
    ''' True, after a message, while Excel is editing a cell.
    ''' </summary>
    Friend Function CheckIfCellEdited() As Boolean
        If MyApp.Ready Then Return False
        MessageOut("セルの編集を終了してから操作してください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
        Return True
    End Function

    Friend Sub CopyRangeTask(rngSrc As NetOffice.ExcelApi.Range, rngDest As NetOffice.ExcelApi.Range)
        rngSrc.Copy(rngDest)
    End Sub

    ''' <summary>
    ''' Lets Excel and the forms handle their messages, then waits waitTime milliseconds.
    ''' </summary>
    Friend Sub WaitPreProcess(waitTime As Integer)
        Application.DoEvents()
        Threading.Thread.Sleep(waitTime)
    End Sub

    ''' <summary>
    ''' The Make menu on ShtMake, the each-sheet menu on ShtBlank and the content sheets, neither on
    ''' the other fixed sheets.
    ''' </summary>
    Friend Sub ShowOrHideMenuForm()
        Dim sheetName As String = MyBook.ActiveSheet.Name
        InstMenuMake.Visible = (sheetName = ShtMake)
        InstMenuEach.Visible = (sheetName <> ShtMake) And (sheetName <> ShtUsage) And
                               (sheetName <> ShtWeather) And (sheetName <> ShtWeekly)
    End Sub

    ''' <summary>
    ''' The 1-based position of the name in the collection, or -1 when it is absent.
    ''' </summary>
    Friend Function SheetIndexInCollection(sheetName As String, shtCollection As Collection) As Integer
        For index As Integer = 1 To shtCollection.Count
            If CStr(shtCollection.Item(index)) = sheetName Then Return index
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Writes the collection's names, in order, into the sheet-name table on ShtMake and clears
    ''' what is left below.
    ''' </summary>
    Friend Sub SetSheetNameTable(shtCollection As Collection)
        UnprotectSheet(ShtMake, "")
        Dim netSheet As NetOffice.ExcelApi.Worksheet = MyBook.Sheets(ShtMake)
        Dim lastRow As Integer = netSheet.Cells(MaxRows, ShtDispStCol).End(XlDirection.xlUp).Row
        For rowNo As Integer = ShtDispStRow To Math.Max(lastRow, ShtDispStRow + shtCollection.Count - 1)
            Dim index As Integer = rowNo - ShtDispStRow + 1
            netSheet.Cells(rowNo, ShtDispStCol).Value = If(index <= shtCollection.Count, shtCollection.Item(index), "")
        Next
        ProtectSheet(ShtMake)
        netSheet.Dispose()
    End Sub

    ' user32's FindWindow is not on Mono; FindWindowExW with two null handles finds the same
    ' top-level window.
    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Private Function FindWindowExW(parentHandle As IntPtr, childAfter As IntPtr, className As String, windowName As String) As IntPtr
    End Function

    Friend Function FindWindow(className As String, windowName As String) As IntPtr
        Return FindWindowExW(IntPtr.Zero, IntPtr.Zero, className, windowName)
    End Function

End Module
