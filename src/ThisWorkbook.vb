' Runs the workbook side of the digital board in Excel: connects at startup, then polices sheet
' events so that the sheet list in SharedCommonClass.SheetNameCollection, the sheet-name table and
' the slide list on ShtMake stay in step with the real sheets. Sheets added or copied by hand are
' deleted at once, a rename is carried into the list when the sheet is left or edited, and
' deleting a fixed sheet ends the session. SharedCommonClass.MyApp set to Nothing is the shared
' signal of that end: every event handler checks it first and quits Excel. DeActivatedSheetName
' passes the name of the sheet just left from SheetDeactivate to SheetActivate, and DeleteNoCheck
' marks the workbook's own deletions so SheetBeforeDelete lets them through. The rest handles
' closing, the weather-area picker on D2 and turning PDF pages named in column CD into pictures.
Imports NetOffice.ExcelApi.Enums

<Global.Microsoft.VisualStudio.Tools.Applications.Runtime.StartupObjectAttribute(0),
 Global.System.Security.Permissions.PermissionSetAttribute(Global.System.Security.Permissions.SecurityAction.Demand, Name:="FullTrust")>
Partial Public NotInheritable Class ThisWorkbook
    Inherits Global.Microsoft.Office.Tools.Excel.WorkbookBase

    ''' <summary>
    ''' Created in InitializeControls through Globals.Factory and disposed in OnShutdown before the
    ''' base shutdown runs.
    ''' </summary>
    Friend WithEvents ActionsPane As Global.Microsoft.Office.Tools.ActionsPane
    ''' <summary>
    ''' The raw Excel interop application; ThisWorkbook_Startup wraps it in a NetOffice Application,
    ''' and the rest of the code works through that wrapper.
    ''' </summary>
    Friend WithEvents ThisApplication As Global.Microsoft.Office.Interop.Excel.Application

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub Initialize()
        ' The base must initialise first, and the host application must be fetched before anything
        ' below uses the workbook; Globals.ThisWorkbook is published before controls are created
        ' so they can reach it.
        MyBase.Initialize()
        Me.ThisApplication = Me.GetHostItem(Of Global.Microsoft.Office.Interop.Excel.Application)(GetType(Global.Microsoft.Office.Interop.Excel.Application), "Application")
        Globals.ThisWorkbook = Me
        Global.System.Windows.Forms.Application.EnableVisualStyles()
        Me.InitializeCachedData()
        Me.InitializeControls()
        Me.InitializeComponents()
        Me.InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub FinishInitialization()
        ' OnStartup raises Startup, which runs ThisWorkbook_Startup once the host has finished
        ' initialising.
        Me.OnStartup()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub InitializeDataBindings()
        ' Binding is bracketed by BeginInit and EndInit on both the workbook and the actions pane,
        ' so neither applies changes half-way through binding.
        Me.BeginInitialization()
        Me.BindToData()
        Me.EndInitialization()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeCachedData()
        ' Without a data host there is nothing cached to restore, and the cache is filled only
        ' once the host reports it ready.
        If (Me.DataHost Is Nothing) Then
            Return
        End If
        If Me.DataHost.IsCacheInitialized Then
            Me.DataHost.FillCachedData(Me)
        End If
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeData()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BindToData()
    End Sub

    ''' <summary>
    ''' StartCaching, StopCaching, IsCached and NeedsFill each forward to DataHost with this
    ''' workbook as the host; unlike InitializeCachedData they do not check DataHost for Nothing.
    ''' </summary>
    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StartCaching(ByVal MemberName As String)
        Me.DataHost.StartCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Sub StopCaching(ByVal MemberName As String)
        Me.DataHost.StopCaching(Me, MemberName)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function IsCached(ByVal MemberName As String) As Boolean
        Return Me.DataHost.IsCached(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub BeginInitialization()
        ' Begun workbook first, pane second; EndInitialization ends them in the reverse order.
        Me.BeginInit()
        Me.ActionsPane.BeginInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub EndInitialization()
        Me.ActionsPane.EndInit()
        Me.EndInit()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeControls()
        ' Uses the Factory that the constructor stored in Globals, so the constructor must have
        ' run before Initialize.
        Me.ActionsPane = Globals.Factory.CreateActionsPane(Nothing, Nothing, "ActionsPane", "ActionsPane", Me)
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Private Sub InitializeComponents()
    End Sub

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)>
    Private Function NeedsFill(ByVal MemberName As String) As Boolean
        Return Me.DataHost.NeedsFill(Me, MemberName)
    End Function

    <Global.System.Diagnostics.DebuggerNonUserCodeAttribute(),
     Global.System.CodeDom.Compiler.GeneratedCodeAttribute("Microsoft.VisualStudio.Tools.Office.ProgrammingModel.dll", "17.0.0.0"),
     Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Never)>
    Protected Overrides Sub OnShutdown()
        ' The pane is released before the base class shuts the host down.
        CType(Me.ActionsPane, Global.System.IDisposable).Dispose()
        MyBase.OnShutdown()
    End Sub

    'App Mode:NetOffice connect Excel
    Private Shared Property QuitCount As Integer
    ''' <summary>
    ''' Set to True whenever the session ends because a fixed sheet is missing at startup or has
    ''' been deleted.
    ''' </summary>
    Private Shared Property AbortByDelete As Boolean
    ''' <summary>
    ''' True only for the span of the workbook's own Delete calls in SheetActivate and NewSheet, so
    ''' that SheetBeforeDelete returns early instead of treating them as a user deleting a sheet.
    ''' </summary>
    Private Shared Property DeleteNoCheck As Boolean

    ''' <summary>
    ''' Adds the fixed sheet names in the order usage, make, weather, weekly, blank, and returns the
    ''' 1-based position of the first one the workbook lacks, or 0 when all five exist. On failure
    ''' the collection holds only the names before the gap: with ShtWeather missing it returns 3 and
    ''' holds two names. On success, positions 1 to NfixSheets are always the fixed sheets, which
    ''' ResetSheetNameCollection relies on when it starts its search at NfixSheets + 1.
    ''' </summary>
    Private Function SetSheetNameCollection(ByRef shtCollection As Collection) As Integer
        For n = 1 To SharedCommonClass.NfixSheets
            Select Case n
                Case 1
                    Dim sheetName As String = SharedCommonClass.ShtUsage
                    If Not SheetExistsInBook(sheetName) Then Return n
                    shtCollection.Add(sheetName)
                Case 2
                    Dim sheetName As String = SharedCommonClass.ShtMake
                    If Not SheetExistsInBook(sheetName) Then Return n
                    shtCollection.Add(sheetName)
                Case 3
                    Dim sheetName As String = SharedCommonClass.ShtWeather
                    If Not SheetExistsInBook(sheetName) Then Return n
                    shtCollection.Add(sheetName)
                Case 4
                    Dim sheetName As String = SharedCommonClass.ShtWeekly
                    If Not SheetExistsInBook(sheetName) Then Return n
                    shtCollection.Add(sheetName)
                Case 5
                    Dim sheetName As String = SharedCommonClass.ShtBlank
                    If Not SheetExistsInBook(sheetName) Then Return n
                    shtCollection.Add(sheetName)
            End Select
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Sheets(name) throws for an unknown name; the catch turns that into False, and the wrapper is
    ''' disposed only when a sheet was found.
    ''' </summary>
    Private Function SheetExistsInBook(sheetName As String) As Boolean
        Dim result As Boolean

        Dim netSheet1 As NetOffice.ExcelApi.Worksheet
        Try
            netSheet1 = SharedCommonClass.MyBook.Sheets(sheetName)
        Catch ex As Exception
            netSheet1 = Nothing
        End Try
        If netSheet1 Is Nothing Then
            result = False
        Else
            result = True
            netSheet1.Dispose()
        End If
        Return result
    End Function
    ''' <summary>
    ''' Appends every other sheet in the workbook's tab order after the fixed names, so the
    ''' collection mirrors the book as it stands when called.
    ''' </summary>
    Private Sub AddSheetNameCollection(ByRef shtCollection As Collection)
        Dim netSheet1 As NetOffice.ExcelApi.Worksheet = Nothing
        Dim shtName As String
        With SharedCommonClass.MyBook
            For Each netSheet1 In .Sheets
                shtName = netSheet1.Name
                If (shtName = SharedCommonClass.ShtUsage) Or (shtName = SharedCommonClass.ShtMake) Or
                        (shtName = SharedCommonClass.ShtWeather) Or (shtName = SharedCommonClass.ShtWeekly) Or
                        (shtName = SharedCommonClass.ShtBlank) Then
                Else
                    shtCollection.Add(shtName)
                End If
            Next
        End With
        netSheet1.Dispose()
    End Sub
    ''' <summary>
    ''' L1 on ShtMake (row 1, column RegionStCol) holds the SHA-256 digest, in Base64, of this
    ''' machine's name; a match sets LicenseOK without any dialog. Otherwise the key dialog repeats
    ''' until the user cancels, which leaves LicenseOK False and the weather and PDF settings
    ''' unavailable, or until the hashed key matches the fixed digest. A match stores this machine's
    ''' digest rather than the key, so the workbook passes without a prompt only on this machine.
    ''' </summary>
    Private Sub CheckLicense()
        SharedCommonClass.LicenseOK = False
        Dim license1 As String = Sha256License(Environment.MachineName)
        Dim validLicense As String

        Dim netSheet2 As NetOffice.ExcelApi.Worksheet
        netSheet2 = SharedCommonClass.MyBook.Sheets(SharedCommonClass.ShtMake)
        validLicense = Trim(netSheet2.Cells(1, SharedCommonClass.RegionStCol).Value)

        If validLicense = license1 Then
            SharedCommonClass.LicenseOK = True
        Else
            Dim wForm As New LicenseForm

            Dim compName As String = Environment.MachineName
            ' The label gets the 再度 prefix when L1 held some value that did not match, and no
            ' prefix when L1 was blank; the machine name assigned above is always overwritten.
            If validLicense <> "" Then
                compName = "再度"
            Else
                compName = ""
            End If
            wForm.Label1.Text = compName & "ライセンスキーを入力してください"
            wForm.TextBox1.Text = ""

            wForm.StartPosition = FormStartPosition.CenterScreen
            Dim reply As DialogResult
            Do
                wForm.ShowDialog()
                reply = wForm.DialogResult
                If reply <> DialogResult.OK Then
                    SharedCommonClass.MessageOut("[天気予報]と[PDF化]の設定は使用できません",
                                                 Windows.Forms.MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                    Exit Do
                End If
                ' An empty entry is not hashed, so it stays "" and cannot match the digest.
                compName = Trim(wForm.TextBox1.Text)
                If compName <> "" Then
                    compName = Sha256License(compName)
                End If
                If compName = "JW2RRa7HzVTyA/33BeO04UaOk0yRN7cd923gXfzauq8=" Then

                    SharedCommonClass.LicenseOK = True
                    validLicense = license1

                    SharedCommonClass.UnprotectSheet(SharedCommonClass.ShtMake, "")
                    netSheet2.Cells(1, SharedCommonClass.RegionStCol).Value = validLicense
                    SharedCommonClass.ProtectSheet(SharedCommonClass.ShtMake)

                    ' Saved at once so the stored licence survives even if the user later closes
                    ' without saving.
                    SharedCommonClass.MyBook.Save()

                    Exit Do
                Else
                    SharedCommonClass.MessageOut("ライセンスキーが正しくありません",
                                                 Windows.Forms.MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                    wForm.Label1.Text = "再度ライセンスキーを入力してください"
                End If
            Loop
            wForm.Close()
            wForm.Dispose()

        End If
        netSheet2.Dispose()
    End Sub

    ''' <summary>
    ''' UTF-8 bytes of the text, hashed with SHA-256 and returned as Base64: 32 hash bytes always
    ''' give 44 characters ending in one '='.
    ''' </summary>
    Private Function Sha256License(str As String) As String
        Dim bytes As Byte() = System.Text.Encoding.UTF8.GetBytes(str)

        Dim sha256 As New System.Security.Cryptography.SHA256CryptoServiceProvider()
        Dim hash As Byte() = sha256.ComputeHash(bytes)

        Return System.Convert.ToBase64String(hash)
    End Function

    ''' <summary>
    ''' Both arrays get NumRegion slots (11) even without a licence, but they are filled only when
    ''' licensed, because the weather form is reachable only then. Row 3 + m - 1 of ShtMake
    ''' describes region m: column L its name, M its jurisdiction, N its names and O the issuing
    ''' offices, both split on the full-width space. RegionNo keeps running totals: with 1 name in
    ''' the first row and 6 in the second, RegionNo starts {1, 7}, and name index 3 falls in the
    ''' second region at offset 3 - (7 - 6) = 2, which is how JmaUrlF picks the office from LMO.
    ''' </summary>
    Private Sub SetMeteorologicalTable()
        ReDim SharedCommonClass.RegionTable(0 To SharedCommonClass.NumRegion - 1)
        ReDim SharedCommonClass.RegionNo(0 To SharedCommonClass.NumRegion - 1)

        If SharedCommonClass.LicenseOK = True Then
            ' Adds TLS 1.2 to the enabled protocols without dropping the ones already set; one
            ' HttpClient is then shared by every download, and a request that takes longer than 10
            ' seconds fails, which JmaUrlF and XmlLoad catch.
            System.Net.ServicePointManager.SecurityProtocol = System.Net.ServicePointManager.SecurityProtocol Or System.Net.SecurityProtocolType.Tls12
            SharedCommonClass.ClientContent = New System.Net.Http.HttpClient
            SharedCommonClass.ClientContent.Timeout = TimeSpan.FromSeconds(10)

            SharedCommonClass.NumPrefName = 0
            Dim netSheet1 As NetOffice.ExcelApi.Worksheet = Nothing
            Dim cellText As String
            Dim strs As String()
            Dim strCount As Integer
            Dim cnt As Integer

            Dim m As Integer

            For m = 1 To SharedCommonClass.NumRegion
                netSheet1 = SharedCommonClass.MyBook.Sheets(SharedCommonClass.ShtMake)
                cellText = netSheet1.Cells(SharedCommonClass.ShtDispStRow + m - 1, SharedCommonClass.RegionStCol + 2).Value

                strs = Split(cellText, "　")
                strCount = UBound(strs) - LBound(strs) + 1
                For cnt = 1 To strCount
                    ' PrefNameArray grows by one slot per name, so after the loop NumPrefName
                    ' equals its length and the last RegionNo entry.
                    ReDim Preserve SharedCommonClass.PrefNameArray(0 To SharedCommonClass.NumPrefName)
                    SharedCommonClass.PrefNameArray(SharedCommonClass.NumPrefName) = strs(cnt - 1)
                    SharedCommonClass.NumPrefName += 1
                Next
                SharedCommonClass.RegionNo(m - 1) = SharedCommonClass.NumPrefName

                SharedCommonClass.RegionTable(m - 1).RegionName = netSheet1.Cells(SharedCommonClass.ShtDispStRow + m - 1, SharedCommonClass.RegionStCol).Value
                SharedCommonClass.RegionTable(m - 1).Jurisdiction = netSheet1.Cells(SharedCommonClass.ShtDispStRow + m - 1, SharedCommonClass.RegionStCol + 1).Value
                SharedCommonClass.RegionTable(m - 1).NumPref = strCount

                cellText = netSheet1.Cells(SharedCommonClass.ShtDispStRow + m - 1, SharedCommonClass.RegionStCol + 3).Value
                strs = Split(cellText, "　")
                ' LMO is matched to the names of column N by position, so both cells must list the
                ' same number of entries in the same order.
                SharedCommonClass.RegionTable(m - 1).LMO = strs
            Next
            netSheet1.Dispose()

        End If


    End Sub

    ''' <summary>
    ''' The menus must be built after ButtonEventCollection exists, because the each-sheet menu's
    ''' constructor adds its button handlers to it. Screen updating is off while the forms are
    ''' created, and the final call shows whichever menu suits the active sheet.
    ''' </summary>
    Private Sub ShowMakeMenuForm()
        SharedCommonClass.ExcelWindowHandle = FindWindow("XLMAIN", Nothing)

        SharedCommonClass.ButtonEventCollection = New Collection

        SharedCommonClass.StartSpeedup()

        SharedCommonClass.InstMenuMake = New MenuOfMakeSheetForm
        SharedCommonClass.InstMenuEach = New MenuOfEachSheetForm

        SharedCommonClass.EndSpeedup()

        SharedCommonClass.MessageOut("かんたんデジタル掲示板を開始します",
                                     Windows.Forms.MessageBoxButtons.OK, "かんたんデジタル掲示板", MessageBoxIcon.None)

        SharedCommonClass.ShowOrHideMenuForm()
    End Sub

    ''' <summary>
    ''' Records the name of the sheet being left, which lets the next SheetActivate tell whether
    ''' that sheet was renamed or copied while it was active; events from other workbooks are
    ''' ignored.
    ''' </summary>
    Private Sub ThisWorkbook_SheetDeactivate(Sh As Object) Handles Me.SheetDeactivate
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            Dim sheet1 As Microsoft.Office.Interop.Excel.Worksheet = CType(Sh, Microsoft.Office.Interop.Excel.Worksheet)
            SharedCommonClass.DeActivatedSheetName = sheet1.Name
            ' Releases the COM wrapper for Sh rather than waiting for garbage collection.
            If System.Runtime.InteropServices.Marshal.IsComObject(sheet1) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(sheet1)
        End If
    End Sub

    ''' <summary>
    ''' Runs only after a sheet of this workbook was left. A differing sheet count means a sheet was
    ''' copied by hand; a copy is the newly active sheet, so the active sheet is deleted. With equal
    ''' counts, a left sheet that still exists under a name missing from the list was renamed, and
    ''' the list, table and slide list are updated.
    ''' </summary>
    Private Sub ThisWorkbook_SheetActivate(Sh As Object) Handles Me.SheetActivate
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            If SharedCommonClass.SheetNameCollection IsNot Nothing Then
                If SharedCommonClass.DeActivatedSheetName <> "" Then
                    ' For example, 8 sheets in the book against 7 names in the list gives 1, and
                    ' the active copy is removed; deletions never reach this point unbalanced,
                    ' since SheetBeforeDelete removes the name first.
                    Dim addedSheets As Integer = SharedCommonClass.MyBook.Sheets.Count - SharedCommonClass.SheetNameCollection.Count
                    If addedSheets <> 0 Then
                        SharedCommonClass.MessageOut("シートを手動操作でコピーしたため、コピーしたシートを削除します。" & vbCrLf &
                                                     "[シートコピー] ボタンを使用してください。",
                                                     Windows.Forms.MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)

                        With SharedCommonClass.MyApp
                            ' Alerts are off so Excel deletes without asking, and DeleteNoCheck
                            ' keeps SheetBeforeDelete from handling this deletion as a user
                            ' action.
                            .DisplayAlerts = False

                            Dim netSheet2 As NetOffice.ExcelApi.Worksheet = SharedCommonClass.MyBook.ActiveSheet
                            DeleteNoCheck = True
                            netSheet2.Delete()
                            DeleteNoCheck = False
                            .DisplayAlerts = True

                            netSheet2.Dispose()

                            SharedCommonClass.DeActivatedSheetName = ""
                        End With
                    Else
                        If SheetExistsInBook(SharedCommonClass.DeActivatedSheetName) Then
                            If SharedCommonClass.SheetIndexInCollection(SharedCommonClass.DeActivatedSheetName, SharedCommonClass.SheetNameCollection) < 0 Then
                                ResetSheetNameCollection(SharedCommonClass.DeActivatedSheetName, SharedCommonClass.SheetNameCollection)
                                SharedCommonClass.SetSheetNameTable(SharedCommonClass.SheetNameCollection)
                            End If
                        End If
                    End If
                End If
            End If
            SharedCommonClass.ShowOrHideMenuForm()
            ' Cleared on every activation so a stale name is never compared against a later
            ' switch.
            SharedCommonClass.DeActivatedSheetName = ""
        End If
    End Sub

    ''' <summary>
    ''' Called with a sheet name the list lacks, which means a sheet was renamed. If a fixed sheet
    ''' is now missing, the renamed sheet must be that one, so it gets its fixed name back, with the
    ''' fixed name passed as the unprotect password. Otherwise the first content name of the old
    ''' list that the rebuilt list lacks is the old name, and the new name replaces it in the same
    ''' position.
    ''' </summary>
    Private Sub ResetSheetNameCollection(sheetName As String, ByRef shtCollection As Collection)
        Dim collection1 As New Collection
        Dim sheetNo As Integer = SetSheetNameCollection(collection1)
        Dim currentName As String = ""
        If sheetNo > 0 Then
            SharedCommonClass.MessageOut("重要なシートの削除や名前の変更はできません。",
                                         Windows.Forms.MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
            Select Case sheetNo
                Case 1
                    currentName = SharedCommonClass.ShtUsage
                Case 2
                    currentName = SharedCommonClass.ShtMake
                Case 3
                    currentName = SharedCommonClass.ShtWeather
                Case 4
                    currentName = SharedCommonClass.ShtWeekly
                Case 5
                    currentName = SharedCommonClass.ShtBlank
            End Select
            SharedCommonClass.UnprotectSheet(sheetName, currentName)
            CType(SharedCommonClass.MyBook.Sheets(sheetName), NetOffice.ExcelApi.Worksheet).Name = currentName
            SharedCommonClass.ProtectSheet(currentName)
        Else
            AddSheetNameCollection(collection1)
            Dim maxNum As Integer = shtCollection.Count
            Dim oldIndex As Integer
            ' Example: old list of the five fixed names then A, B; A renamed to C gives the
            ' rebuilt list C, B. Index 6 holds A, which is absent there, so the loop stops with
            ' oldIndex 6 and currentName A.
            For oldIndex = SharedCommonClass.NfixSheets + 1 To maxNum
                currentName = shtCollection.Item(oldIndex)
                Dim found As Boolean = False
                Dim index As Integer
                For index = SharedCommonClass.NfixSheets + 1 To maxNum
                    If currentName = collection1.Item(index) Then
                        found = True
                        Exit For
                    End If
                Next
                If Not found Then Exit For
            Next
            ' After removing index 6 the count is 6, so C is inserted before position 6 and the
            ' order is kept; had the last name B been renamed, oldIndex 7 would exceed the new
            ' count and the name would be appended.
            shtCollection.Remove(oldIndex)
            If oldIndex <= shtCollection.Count Then
                shtCollection.Add(sheetName, , oldIndex)
            Else
                shtCollection.Add(sheetName)
            End If

            SharedCommonClass.UnprotectSheet(SharedCommonClass.ShtMake, "")
            Dim netSheet1 As NetOffice.ExcelApi.Worksheet = SharedCommonClass.MyBook.Sheets(SharedCommonClass.ShtMake)
            Dim lastRow As Integer
            With netSheet1
                ' The last used row in column B is found by searching upward from the bottom row;
                ' every slide-list entry from row 5 down that holds the old name is rewritten to
                ' the new one.
                lastRow = .Cells(SharedCommonClass.MaxRows, SharedCommonClass.MakeStCol).End(XlDirection.xlUp).Row
                For rowNo As Integer = SharedCommonClass.MakeStRow To lastRow
                    If CStr(.Cells(rowNo, SharedCommonClass.MakeStCol).Value) = currentName Then
                        .Cells(rowNo, SharedCommonClass.MakeStCol).Value = sheetName
                    End If
                Next
            End With
            SharedCommonClass.ProtectSheet(SharedCommonClass.ShtMake)

            netSheet1.Dispose()
            collection1 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' An edit on a sheet whose current name is not in the list is treated as a rename and handled
    ''' like the rename check in SheetActivate, without waiting for the sheet to be left.
    ''' </summary>
    Private Sub ThisWorkbook_SheetChange(Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range) Handles Me.SheetChange
        Dim sheet1 As Microsoft.Office.Interop.Excel.Worksheet = CType(Sh, Microsoft.Office.Interop.Excel.Worksheet)
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            If SharedCommonClass.SheetNameCollection IsNot Nothing Then
                If SharedCommonClass.SheetIndexInCollection(sheet1.Name, SharedCommonClass.SheetNameCollection) < 0 Then
                    ResetSheetNameCollection(sheet1.Name, SharedCommonClass.SheetNameCollection)
                    SharedCommonClass.SetSheetNameTable(SharedCommonClass.SheetNameCollection)
                End If
            End If
            SharedCommonClass.ShowOrHideMenuForm()
            SharedCommonClass.DeActivatedSheetName = ""
            If System.Runtime.InteropServices.Marshal.IsComObject(sheet1) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(sheet1)
        End If

    End Sub

    ''' <summary>
    ''' Every sheet added by hand is deleted as soon as it appears, with alerts off and
    ''' DeleteNoCheck set so the delete handler lets it pass.
    ''' </summary>
    Private Sub ThisWorkbook_NewSheet(Sh As Object) Handles Me.NewSheet
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            SharedCommonClass.MessageOut("シートタブ右側の＋ボタンクリックなど手動操作によるシート追加/挿入はできません。",
                                         Windows.Forms.MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)

            With SharedCommonClass.MyApp
                .DisplayAlerts = False
                DeleteNoCheck = True
                CType(Sh, Microsoft.Office.Interop.Excel.Worksheet).Delete()
                DeleteNoCheck = False
                .DisplayAlerts = True
                SharedCommonClass.DeActivatedSheetName = ""
            End With
        End If
    End Sub

    ''' <summary>
    ''' Deleting a fixed sheet closes the menus and sets MyApp to Nothing, so every later event of
    ''' this workbook quits Excel. Deleting a content sheet removes its name from the list, rewrites
    ''' the sheet-name table and clears that name from the slide list.
    ''' </summary>
    Private Sub ThisWorkbook_SheetBeforeDelete(Sh As Object) Handles Me.SheetBeforeDelete
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            ' Cleared so the activation that follows the deletion does not take the deleted name
            ' for a renamed sheet.
            SharedCommonClass.DeActivatedSheetName = ""

            If DeleteNoCheck Then Exit Sub

            Dim sheetName As String = CType(Sh, Microsoft.Office.Interop.Excel.Worksheet).Name
            If (sheetName = SharedCommonClass.ShtUsage) OrElse
                    (sheetName = SharedCommonClass.ShtMake) OrElse
                    (sheetName = SharedCommonClass.ShtWeather) OrElse
                    (sheetName = SharedCommonClass.ShtWeekly) OrElse
                    (sheetName = SharedCommonClass.ShtBlank) Then
                SharedCommonClass.MessageOut("本システムの削除禁止シートを削除したため終了します。",
                                             Windows.Forms.MessageBoxButtons.OK, "Error", MessageBoxIcon.Exclamation)
                AbortByDelete = True
                SharedCommonClass.QuitForced = True

                If SharedCommonClass.InstMenuEach IsNot Nothing Then SharedCommonClass.InstMenuEach.Close()
                If SharedCommonClass.InstMenuMake IsNot Nothing Then SharedCommonClass.InstMenuMake.Close()

                SharedCommonClass.MyApp = Nothing

            Else
                SharedCommonClass.StartSpeedup()

                Dim oldIndex As Integer = SharedCommonClass.SheetIndexInCollection(sheetName,
                                                                                    SharedCommonClass.SheetNameCollection)
                SharedCommonClass.SheetNameCollection.Remove(oldIndex)
                SharedCommonClass.SetSheetNameTable(SharedCommonClass.SheetNameCollection)

                SharedCommonClass.UnprotectSheet(SharedCommonClass.ShtMake, "")

                Dim netSheet1 As NetOffice.ExcelApi.Worksheet = SharedCommonClass.MyBook.Sheets(SharedCommonClass.ShtMake)
                With netSheet1
                    Dim lastRow As Integer = .Cells(SharedCommonClass.MaxRows, SharedCommonClass.MakeStCol).End(XlDirection.xlUp).Row
                    For rowNo As Integer = SharedCommonClass.MakeStRow To lastRow
                        If CStr(.Cells(rowNo, SharedCommonClass.MakeStCol).Value) = sheetName Then
                            ' The entry is cleared in place, so the slide list keeps its other
                            ' rows where they were.
                            .Cells(rowNo, SharedCommonClass.MakeStCol).ClearContents()
                        End If
                    Next
                End With

                SharedCommonClass.ProtectSheet(SharedCommonClass.ShtMake)

                netSheet1.Dispose()
                SharedCommonClass.ShowOrHideMenuForm()
                SharedCommonClass.EndSpeedup()

            End If
        End If
    End Sub

    ''' <summary>
    ''' With MyApp gone, the menus are closed and the workbook is marked saved, so Excel does not
    ''' prompt, and Excel quits. Otherwise the clipboard is cleared first, then one of three paths
    ''' runs: a forced quit, batch mode, or a save prompt for the user.
    ''' </summary>
    Private Sub ThisWorkbook_BeforeClose(ByRef Cancel As Boolean) Handles Me.BeforeClose

        ' Shift_JIS is used for the batch result file only.
        Dim enc As System.Text.Encoding = System.Text.Encoding.GetEncoding("shift_jis")
        If SharedCommonClass.MyApp Is Nothing Then
            If SharedCommonClass.InstMenuEach IsNot Nothing Then SharedCommonClass.InstMenuEach.Close()
            If SharedCommonClass.InstMenuMake IsNot Nothing Then SharedCommonClass.InstMenuMake.Close()
            Saved = True

            ClearClipboard()
            Application.Quit()

        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub

            ClearClipboard()

            If SharedCommonClass.QuitForced Then
                ' QuitCount counts the closes seen during a forced quit: when this is the only
                ' open workbook Excel itself quits, otherwise the first call closes this workbook
                ' unsaved and later calls return at once.
                QuitCount += 1
                If SharedCommonClass.MyApp.Workbooks.Count <= 1 Then
                    If SharedCommonClass.InstMenuEach IsNot Nothing Then SharedCommonClass.InstMenuEach.Close()
                    If SharedCommonClass.InstMenuMake IsNot Nothing Then SharedCommonClass.InstMenuMake.Close()
                    SharedCommonClass.MyBook.Saved = True
                    SharedCommonClass.MyApp.Quit()
                Else
                    If QuitCount = 1 Then
                        SharedCommonClass.MyBook.Close(False)
                    Else
                        Exit Sub
                    End If
                End If

            Else
                ' In batch mode nothing is asked or saved; the messages MessageOut collected are
                ' written to Result.txt in the Data folder next to the workbook, and the buffer is
                ' emptied.
                If SharedCommonClass.Batch = True Then
                    If SharedCommonClass.MsgBatch <> "" Then
                        Dim dirRoot As String = SharedCommonClass.MyBook.Path
                        Dim dirNew As String = dirRoot & SharedCommonClass.SubDirData
                        ' Dir returns "" when the folder does not exist, so it is created before
                        ' writing.
                        If Dir(dirNew, FileAttribute.Directory) = "" Then
                            MkDir(dirNew)
                        End If
                        Dim batFile As String = dirNew & "\Result.txt"
                        System.IO.File.WriteAllText(batFile, SharedCommonClass.MsgBatch, enc)
                    End If
                    SharedCommonClass.MsgBatch = ""
                Else
                    ' Yes removes the PDF files and page marks before saving; Cancel keeps the
                    ' workbook open; No marks it saved so Excel does not ask a second time.
                    Select Case SharedCommonClass.MessageOut("'" & SharedCommonClass.MyBook.Name & "'を保存しますか？",
                                                 Windows.Forms.MessageBoxButtons.YesNoCancel, "終了処理", MessageBoxIcon.Exclamation)
                        Case Windows.Forms.DialogResult.Yes
                            DeletePdf()
                            If SharedCommonClass.InstMenuEach IsNot Nothing Then SharedCommonClass.InstMenuEach.Close()
                            If SharedCommonClass.InstMenuMake IsNot Nothing Then SharedCommonClass.InstMenuMake.Close()
                            SharedCommonClass.MyBook.Save()
                        Case Windows.Forms.DialogResult.Cancel
                            Cancel = True
                        Case Windows.Forms.DialogResult.No
                            If SharedCommonClass.InstMenuEach IsNot Nothing Then SharedCommonClass.InstMenuEach.Close()
                            If SharedCommonClass.InstMenuMake IsNot Nothing Then SharedCommonClass.InstMenuMake.Close()
                            SharedCommonClass.MyBook.Saved = True
                    End Select
                End If


            End If
        End If

    End Sub

    ''' <summary>
    ''' Replaces whatever the clipboard holds, such as a picture copied by EmbedPdfIter, with one
    ''' space; a clipboard error is ignored so closing goes on.
    ''' </summary>
    Private Sub ClearClipboard()
        Try
            Windows.Forms.Clipboard.SetText(" ")
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Deletes the page PDFs in the Data folder, ignoring the error Kill raises when no file
    ''' matches. On each content sheet that has entries in column CD from row 5, every third row is
    ''' emptied and set back to black, the colour that EmbedPdf reads as not yet embedded.
    ''' </summary>
    Private Sub DeletePdf()
        SharedCommonClass.StartSpeedup()

        Dim netSheet1 As NetOffice.ExcelApi.Worksheet

        Dim sheetName As String
        Try
            Kill(SharedCommonClass.MyBook.Path & SharedCommonClass.SubDirData & "\*_(Page_*).pdf")
        Catch ex As Exception

        End Try
        Dim lastRow As Integer
        For Each netSheet1 In SharedCommonClass.MyBook.Worksheets
            sheetName = netSheet1.Name
            If (sheetName <> SharedCommonClass.ShtUsage) And
                (sheetName <> SharedCommonClass.ShtMake) And
                (sheetName <> SharedCommonClass.ShtWeather) And
                (sheetName <> SharedCommonClass.ShtWeekly) And
                (sheetName <> SharedCommonClass.ShtBlank) Then

                With netSheet1
                    ' For entries in rows 5, 8 and 11 the upward search gives 11, and the loop
                    ' visits 5, 8 and 11.
                    lastRow = .Cells(SharedCommonClass.MaxRows, SharedCommonClass.PdfCol).End(XlDirection.xlUp).Row
                    If lastRow >= SharedCommonClass.PdfRow Then

                        SharedCommonClass.UnprotectSheet(sheetName, "")
                        For rowNo As Integer = SharedCommonClass.PdfRow To lastRow Step SharedCommonClass.PdfStep
                            .Cells(rowNo, SharedCommonClass.PdfCol).Value = ""
                            .Cells(rowNo, SharedCommonClass.PdfCol).Font.Color = RGB(0, 0, 0)

                        Next

                        SharedCommonClass.ProtectSheet(sheetName)
                    End If
                End With
            End If
        Next
        SharedCommonClass.EndSpeedup()
    End Sub

    ''' <summary>
    ''' Only cell D2 of ShtMake (row 2, column 4, the same cell as MakeRangeRegion) is handled. Its
    ''' context menu is always suppressed, but the form opens only with a valid licence, since the
    ''' weather tables are filled only then.
    ''' </summary>
    Private Sub ThisWorkbook_SheetBeforeRightClick(Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean) Handles Me.SheetBeforeRightClick
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            Cancel = False

            If CType(Sh, Microsoft.Office.Interop.Excel.Worksheet).Name <> SharedCommonClass.ShtMake Then Exit Sub

            Dim rowNo As Integer = Target.Row
            Dim colNo As Integer = Target.Column

            If (rowNo = 2) And (colNo = 4) Then
                If SharedCommonClass.LicenseOK Then
                    ShowWeatherForm()
                End If
                Cancel = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' D2 holds five comma-joined fields: prefecture, area, forecast station, weekly station and a
    ''' free-text area. Half-width and full-width spaces, 、, ， and line feeds are turned into commas
    ''' first. An empty cell becomes four commas, giving five empty fields, so strs(0) always
    ''' exists.
    ''' </summary>
    Private Sub ShowWeatherForm()
        Dim netSheet1 As NetOffice.ExcelApi.Worksheet = SharedCommonClass.MyBook.Sheets(SharedCommonClass.ShtMake)

        Dim cellText As String
        cellText = Trim(netSheet1.Range(SharedCommonClass.MakeRangeRegion).Value)

        If cellText = "" Then
            cellText = ",,,,"
        End If
        cellText = Replace(Replace(cellText, " ", ","), "　", ",")
        cellText = Replace(cellText, "、", ",")
        cellText = Replace(cellText, "，", ",")
        cellText = Replace(cellText, vbLf, ",")

        Dim strs As String() = Split(cellText, ",")
        Dim prefName As String = strs(0)
        Dim area1 As String
        Dim station1 As String
        Dim station2 As String
        Dim area2 As String
        ' The free-text field is read back only when there are exactly five fields; X、Y、Z、Z、W
        ' gives W, but any extra separator, such as a space inside a name, leaves it empty.
        If UBound(strs) = 4 Then
            area2 = strs(4)
        Else
            area2 = ""
        End If

        Dim wForm As New AreaForm
        PrefDropDown(wForm, prefName)
        With wForm
            .Area2.Text = area2

            .StartPosition = FormStartPosition.CenterScreen
            Dim reply As DialogResult
            reply = .ShowDialog()
            If reply = DialogResult.OK Then

                prefName = .PrefText.SelectedItem
                area1 = .Area1.SelectedItem
                station1 = .Station1.SelectedItem
                station2 = .Station2.SelectedItem
                area2 = .Area2.Text

                SharedCommonClass.UnprotectSheet(SharedCommonClass.ShtMake, "")
                ' The form's choices are written back joined by commas, so the next opening splits
                ' them the same way.
                netSheet1.Range(SharedCommonClass.MakeRangeRegion).Value = prefName & "," & area1 & "," & station1 & "," & station2 & "," & area2
                SharedCommonClass.ProtectSheet(SharedCommonClass.ShtMake)
            End If
        End With
        wForm.Close()
        wForm.Dispose()

        netSheet1.Dispose()
    End Sub

    ''' <summary>
    ''' The list follows PrefNameArray's order, and the name from D2 is selected when it matches
    ''' exactly, else the first entry. DropDownList allows only listed names to be picked.
    ''' </summary>
    Private Sub PrefDropDown(wForm As AreaForm, prefName As String)
        Dim index As Integer = -1
        Dim n As Integer
        With wForm.PrefText
            .Items.Clear()
            For n = 1 To SharedCommonClass.NumPrefName
                .Items.Add(SharedCommonClass.PrefNameArray(n - 1))
                If prefName = SharedCommonClass.PrefNameArray(n - 1) Then
                    index = n - 1
                End If
            Next
            If index = -1 Then
                index = 0
            End If
            .SelectedIndex = index
            .DropDownStyle = ComboBoxStyle.DropDownList
        End With
    End Sub

    Private Sub ThisWorkbook_SheetBeforeDoubleClick(Sh As Object, ByVal Target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean) Handles Me.SheetBeforeDoubleClick
        If SharedCommonClass.MyApp Is Nothing Then
            Application.Quit()
        Else
            If SharedCommonClass.MyApp.ActiveWorkbook.Name <> SharedCommonClass.MyBook.Name Then Exit Sub
            SharedCommonClass.ShowOrHideMenuForm()
            ' The menu visibility is refreshed before a double-click is checked for a PDF page
            ' cell.
            CheckFileName(CType(Sh, Microsoft.Office.Interop.Excel.Worksheet).Name, Target, Cancel)
        End If
    End Sub

    ''' <summary>
    ''' Acts only in column CD from row 5 on content sheets and ShtBlank. Cancel stops Excel from
    ''' entering edit mode there, so every such double-click goes to EmbedPdf, which does nothing
    ''' for an empty cell.
    ''' </summary>
    Private Sub CheckFileName(sheetName As String, ByVal Target As Microsoft.Office.Interop.Excel.Range, ByRef Cancel As Boolean)
        Cancel = False
        If (sheetName = SharedCommonClass.ShtUsage) Or
               (sheetName = SharedCommonClass.ShtMake) Or
               (sheetName = SharedCommonClass.ShtWeather) Or
               (sheetName = SharedCommonClass.ShtWeekly) Then
            Exit Sub
        End If
        Dim rowNo As Integer = Target.Row
        Dim colNo As Integer = Target.Column
        If colNo <> SharedCommonClass.PdfCol Then Exit Sub
        If rowNo < SharedCommonClass.PdfRow Then Exit Sub

        Cancel = True
        EmbedPdf(rowNo, colNo)
    End Sub

    ''' <summary>
    ''' The cell's text names a file in the Data folder. A red font marks a page already turned into
    ''' a picture, so a second double-click does nothing. The PDF is embedded as an OLE object and
    ''' copied as a picture by EmbedPdfIter, and the OLE shape is then deleted, so only the picture
    ''' remains. On failure the colour goes back to black so the user can try again.
    ''' </summary>
    Private Sub EmbedPdf(rowNo As Integer, colNo As Integer)
        Dim dirRoot As String = SharedCommonClass.MyBook.Path
        Dim dirNew As String = dirRoot & SharedCommonClass.SubDirData
        If Dir(dirNew, FileAttribute.Directory) = "" Then
            MkDir(dirNew)
        End If

        Dim netSheet1 As NetOffice.ExcelApi.Worksheet = SharedCommonClass.MyBook.ActiveSheet
        SharedCommonClass.UnprotectSheet(netSheet1.Name, "")

        With netSheet1
            Dim fileName As String = .Cells(rowNo, colNo).Value
            ' Counted before anything is added: once the OLE shape has been added, the picture
            ' pasted and the OLE shape deleted, the picture sits at this index.
            Dim shapeNo As Long = .Shapes.Count + 1
            Dim objectName As String = "DocXls" & shapeNo
            Dim topValue As Single = .Range("CF" & rowNo).Top
            Dim leftValue As Single = .Range("CF" & rowNo).Left
            Dim succeed As Boolean

            If fileName <> "" Then
                If CInt(.Cells(rowNo, colNo).Font.Color) = RGB(255, 0, 0) Then
                Else
                    .Cells(rowNo, colNo).Font.Color = RGB(255, 0, 0)
                    fileName = dirNew & "\" & fileName

                    ' Selecting column CF (colNo + 2) puts the active cell where the paste lands.
                    .Cells(rowNo, colNo + 2).Select()

                    Dim netOLEs As NetOffice.ExcelApi.OLEObjects = Nothing
                    Dim netOLE As NetOffice.ExcelApi.OLEObject = Nothing
                    Try
                        netOLEs = .OLEObjects()
                        ' Embedded rather than linked, and shown as content, not as an icon.
                        netOLE = netOLEs.Add(Nothing, fileName, False, False)
                        ' Messages are pumped and 100 ms pass before the new object is renamed.
                        SharedCommonClass.WaitPreProcess(SharedCommonClass.WaitTime100)
                        ' The fixed name lets Shapes.Item find the object just added.
                        netOLE.Name = "PDFOLE"
                        succeed = True

                        Dim netShp As NetOffice.ExcelApi.Shape = .Shapes.Item("PDFOLE")
                        netShp.Line.Visible = NetOffice.OfficeApi.Enums.MsoTriState.msoFalse
                        succeed = EmbedPdfIter(netSheet1, netShp)

                        netShp.Delete()
                        netShp.Dispose()
                    Catch ex As Exception
                        succeed = False
                        netOLEs = Nothing
                        netOLE = Nothing
                    End Try

                    If succeed Then
                        .Shapes(shapeNo).Name = objectName
                        With .Shapes(objectName)
                            .ScaleWidth(0.65, NetOffice.OfficeApi.Enums.MsoTriState.msoFalse, NetOffice.OfficeApi.Enums.MsoScaleFrom.msoScaleFromTopLeft)
                            .ScaleHeight(0.65, NetOffice.OfficeApi.Enums.MsoTriState.msoFalse, NetOffice.OfficeApi.Enums.MsoScaleFrom.msoScaleFromTopLeft)
                            .Top = topValue
                            ' Each page is offset 5 points to the right per row number; row 8, for
                            ' example, sits 40 points right of column CF's left edge.
                            .Left = leftValue + rowNo * 5
                            With .Line
                                .Visible = NetOffice.OfficeApi.Enums.MsoTriState.msoTrue
                                .ForeColor.RGB = RGB(51, 51, 51)
                                .ForeColor.TintAndShade = 0
                                .Transparency = 0
                                .Weight = 0.75
                            End With
                        End With
                    Else
                        SharedCommonClass.MessageOut("指定ファイルのデータを作成できませんでした。" & vbCrLf &
                                                     "再実行するか、画像挿入など別の方法で作成してください。",
                                                     Windows.Forms.MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Exclamation)
                        .Cells(rowNo, colNo).Font.Color = RGB(0, 0, 0)
                    End If

                    If netOLE IsNot Nothing Then
                        netOLE.Dispose()
                    End If
                    If netOLEs IsNot Nothing Then
                        netOLEs.Dispose()
                    End If

                End If
            End If
        End With
        SharedCommonClass.ProtectSheet(netSheet1.Name)
        netSheet1.Dispose()
    End Sub

    ''' <summary>
    ''' Tries up to three times to copy the OLE shape and paste it as an enhanced-metafile picture.
    ''' The wait after copying grows with each try: 300, 400 and then 500 ms. A failed try waits a
    ''' further 300 ms. The result stays False unless a paste succeeds, and copy mode is cancelled
    ''' either way.
    ''' </summary>
    Private Function EmbedPdfIter(netSheet As NetOffice.ExcelApi.Worksheet, shpOle As NetOffice.ExcelApi.Shape) As Boolean
        For n As Integer = 1 To 3
            Dim waitTime As Integer = SharedCommonClass.WaitTime300 + SharedCommonClass.WaitTime100 * (n - 1)
            Try
                shpOle.Copy()
                SharedCommonClass.WaitPreProcess(waitTime)
                netSheet.PasteSpecial("図 (拡張メタファイル)", False, False)
                EmbedPdfIter = True
                SharedCommonClass.MyApp.CutCopyMode = False
                Exit For
            Catch ex As Exception
                EmbedPdfIter = False
                SharedCommonClass.MyApp.CutCopyMode = False

                SharedCommonClass.WaitPreProcess(SharedCommonClass.WaitTime300)
            End Try
        Next
    End Function

End Class
