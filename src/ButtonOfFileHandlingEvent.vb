' Lets the user pick Word, Excel, PowerPoint and PDF files, splits each into one PDF per page,
' sheet or slide inside the workbook's data folder, and writes the new file names down one column
' of the active sheet. The button's Click handler calls SetFileName, which clears the column,
' shows the dialog and hands each file to a converter chosen by its extension. All four converters
' share one ByRef row cursor, maxRow, which moves down PdfStep rows per output file. From the
' second file on, each converter copies the first block of rows down to make room. Sheet
' protection and the speedup mode are switched off before this work and restored after it.
Imports System.Windows.Forms
Imports NetOffice
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums
Imports NetOffice.WordApi.Enums
Imports NetOffice.PowerPointApi.Enums

''' <summary>
''' Clicks are only handled after the Control property has been given the button, because the
''' WithEvents field is what connects MenuButton_Click.
''' </summary>
Friend Class ButtonOfFileHandlingEvent

    '-----------------------------------------------------------------------------------------------------------------------------
    ' イベント定義
    '-----------------------------------------------------------------------------------------------------------------------------
    Private WithEvents MenuButton As Button

    '------------------------------------------------------------------------------
    ' コントロール取得
    '------------------------------------------------------------------------------
    Friend WriteOnly Property Control() As Control
        Set(value As Control)
            ' DirectCast throws if the control is not a Button. Assigning the WithEvents field
            ' connects Click to this button and disconnects it from any earlier one.
            MenuButton = DirectCast(value, Button)
        End Set
    End Property

    ''' <summary>メニューボタンを押した時</summary>
    Private Sub MenuButton_Click(sender As Object, e As EventArgs) Handles MenuButton.Click

        ' The work runs only when CheckIfCellEdited returns False and LicenseOK is True.
        If CheckIfCellEdited() Then Exit Sub

        If LicenseOK = True Then
            'ファイル添付ボタンクリック時の処理
            SetFileName()
        End If
    End Sub

    ''' <summary>ファイル添付ボタンクリック時の処理</summary>
    Private Sub SetFileName()

        ' 現在のシートを取得
        Dim shtCur As Worksheet = MyBook.ActiveSheet

        ' These sheets are rejected before protection or speedup is touched, so leaving here needs
        ' no cleanup.
        Select Case shtCur.Name
            Case ShtUsage, ShtMake, ShtWeather, ShtWeekly
                Exit Sub
        End Select

        StartSpeedup()                  'スピードアップ開始
        UnprotectSheet(shtCur.Name, "") ' シートの保護を解除（設定されていた場合）

        Dim maxRow As Integer

        'Dataディレクトリの作成
        Dim dataPath As String = MyBook.Path & SubDirData
        ' Dir returns an empty string when the folder is missing. MkDir creates only the last
        ' level, so MyBook.Path must already exist. SubDirData is appended directly, so it has to
        ' supply its own leading separator.
        If Dir(dataPath, vbDirectory) = "" Then MkDir(dataPath)

        '複数ファイル選択ダイアログ作成
        Dim cfd As New OpenFileDialog With {
                        .Filter = "Office&PDF|*.doc?;*.xls?;*.ppt?;*.pdf", 'フィルタを設定
                        .Title = "PDFデータを作成するファイルを選択してください（複数可）", 'タイトルを設定
                        .RestoreDirectory = True, 'ダイアログを閉じる前に現在のディレクトリを復元する
                        .Multiselect = True 'チェックを入れることで同時複数選択が可
                    }

        'ダイアログが「OK」だったか
        If cfd.ShowDialog() = DialogResult.OK Then

            ' 必要データの集約する行コピー元のデータ範囲取得
            maxRow = shtCur _
               .Cells(MaxRows, PdfCol) _
               .End(XlDirection.xlUp).Row

            ' End(xlUp) from row MaxRows finds the last filled cell in PdfCol. If that cell is
            ' above PdfRow there is nothing to clear. Otherwise every PdfStep-th cell from PdfRow
            ' is emptied and its font set back to black. The clearing happens only when the dialog
            ' returns OK.
            If maxRow >= PdfRow Then
                ' 必要データの集約する行を初期化(いったん全て削除）
                For r As Integer = PdfRow To maxRow Step PdfStep
                    shtCur.Cells(r, PdfCol).Value = ""
                    shtCur.Cells(r, PdfCol).Font.Color = RGB(0, 0, 0)
                Next
            End If
            ' The cursor starts one step above PdfRow, so the first += PdfStep lands on PdfRow.
            ' For example, with PdfRow = 5 and PdfStep = 3 it starts at 2, and the outputs go to
            ' rows 5, 8, 11 and so on.
            maxRow = PdfRow - PdfStep

            For Each fileName As String In cfd.FileNames
                Dim fileShort As String = System.IO.Path.GetFileName(fileName)
                ' Only the name is compared, so a file with the workbook's name is skipped
                ' whatever folder it was picked from.
                If fileShort = MyBook.Name Then
                    Continue For    'データブック自身と同名なら添付しない
                End If

                ' Data作成、ファイル添付
                ' fileShort keeps its extension, so page files are named like
                ' "a.xlsx_(Page_1).pdf". This keeps "a.docx" and "a.pptx" from writing to the same
                ' names.
                Dim dotPos As Integer = InStrRev(fileShort, ".")
                If dotPos > 0 Then
                    ' Only up to three characters after the last dot are used, in lower case. So
                    ' "xlsx", "XLSM" and "xls" all select Excel, and "docx" selects Word. A name
                    ' with no dot, or with any other extension, is skipped silently.
                    Select Case LCase(Mid(fileShort, dotPos + 1, 3))
                        Case "xls"
                            ' maxRow is passed ByRef, so each file's rows follow straight after
                            ' the previous file's rows.
                            Excel2Pdf(fileName, dataPath, fileShort, shtCur, maxRow)
                        Case "doc"
                            Word2Pdf(fileName, dataPath, fileShort, shtCur, maxRow)
                        Case "ppt"
                            Ppt2Pdf(fileName, dataPath, fileShort, shtCur, maxRow)
                        Case "pdf"
                            Pdf2Pdf(fileName, dataPath, fileShort, shtCur, maxRow)
                    End Select
                End If
            Next
        End If

        ' The dialog is disposed whether it returned OK or was cancelled.
        cfd.Dispose()   'ダイアログ開放

        ' The closing steps run in reverse order of the opening ones: protection first, then the
        ' sheet wrapper, then the speedup mode.
        ProtectSheet(shtCur.Name)       ' シートの保護を設定
        shtCur.Dispose()                ' シート開放
        EndSpeedup()                    'スピードダウン
    End Sub

    ''' <summary>Excel ファイルを Pdf に変換</summary>
    Private Sub Excel2Pdf(
            ByVal fileName As String,
            ByVal dataPath As String,
            ByVal pdfName As String,
            ByVal shtCur As Worksheet,
            ByRef maxRow As Integer)

        'コピー先のレンジオブジェクト取得
        Dim rngCpy As Range = shtCur.Range(shtCur.Cells(PdfRow, PdfCol), shtCur.Cells(PdfRow + PdfStep - 1, PdfCol))

        ' This starts as Nothing so the cleanup below can tell whether Open succeeded.
        Dim currentWb As Workbook = Nothing

        ' 総シート数取得
        Dim strPdfFile As String
        Dim allCount As Integer
        Dim pdfCount As Integer = 0

        Try
            ' The workbook opens in the same Excel instance as the board, so its window is minimized
            ' right away. A workbook that cannot be opened is reported below like a failed export.
            currentWb = MyApp.Workbooks.Open(filename:=fileName)
            ' The workbook opens in the same Excel instance as this one. Right after Open, the
            ' active window belongs to the new workbook, which is why this line minimizes that
            ' window.
            MyApp.ActiveWindow.WindowState = XlWindowState.xlMinimized

            With currentWb
                ' Chart sheets are not in Worksheets, so they are skipped too.
                allCount = .Worksheets.Count
                Dim sht As Worksheet = Nothing
                For i As Integer = 1 To allCount
                    sht = .Worksheets(i)
                    With sht
                        If .Visible = True Then
                            ' A sheet counts if its used range has any non-empty cell or it has
                            ' any shape. Hidden or empty sheets produce no file and use up no page
                            ' number, so numbering stays continuous: three sheets with the middle
                            ' one empty give Page_1 and Page_2.
                            If MyApp.WorksheetFunction.CountA(.UsedRange) <> 0 Or .Shapes.Count <> 0 Then
                                'データがあるシートなら
                                pdfCount += 1

                                ' Turning PrintCommunication off batches the page-setup changes.
                                ' It must be turned back on before the export.
                                MyApp.PrintCommunication = False
                                With .PageSetup
                                    ' In VB, a string compared to Nothing with = is treated as an
                                    ' empty string, so this is True when no print area is set. The
                                    ' whole sheet is then scaled to one page.
                                    If .PrintArea = Nothing Then
                                        .Zoom = False
                                        .FitToPagesWide = 1
                                        .FitToPagesTall = 1
                                    End If
                                End With
                                MyApp.PrintCommunication = True

                                strPdfFile = pdfName & "_(Page_" & pdfCount & ").pdf"

                                ' PDF に変換
                                .ExportAsFixedFormat(
                                            Type:=XlFixedFormatType.xlTypePDF,
                                            Filename:=dataPath & "\" & strPdfFile,
                                            Quality:=XlFixedFormatQuality.xlQualityStandard,
                                            IncludeDocProperties:=True,
                                            OpenAfterPublish:=False)

                                ' rngCpyが貼り付ける行をオーバーする場合
                                ' 貼り付ける範囲を追加
                                maxRow += PdfStep
                                ' The first output reuses the block that already exists at PdfRow.
                                ' Every later output gets a copy of that block at its own row, so
                                ' the layout repeats. With PdfRow 5 and PdfStep 3, the second
                                ' output copies rows 5 to 7 down to start at row 8.
                                If maxRow > PdfRow Then

                                    CopyRangeTask(rngCpy, shtCur.Cells(maxRow, PdfCol))
                                End If

                                ' コピー先のセルに値と色を設定
                                shtCur.Cells(maxRow, PdfCol).Value = strPdfFile

                            End If
                        End If
                    End With
                Next

                sht.Dispose()
            End With
        Catch ex As Exception
            MessageOut("[" & fileName & "] のPDF変換ができませんでした。" & vbCrLf &
                       "このため、図データは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
        End Try

        ' Alerts are turned off only around Close so no prompt appears for the opened file. The
        ' workbook is closed whether or not the export succeeded.
        MyApp.DisplayAlerts = False
        If Not (currentWb Is Nothing) Then currentWb.Close()
        MyApp.DisplayAlerts = True

        rngCpy.Dispose()
        If Not (currentWb Is Nothing) Then currentWb.Dispose()
    End Sub

    ''' <summary>Word ファイルを Pdf に変換</summary>
    Private Sub Word2Pdf(
            ByVal fileName As String,
            ByVal dataPath As String,
            ByVal pdfName As String,
            ByVal shtCur As Worksheet,
            ByRef maxRow As Integer)

        ' Wordアプリケーションオブジェクト取得
        Dim COMApp As Microsoft.Office.Interop.Word.Application = Nothing
        Dim wordApp As NetOffice.WordApi.Application = Nothing
        Try
            ' A new Word instance is started for every file. Any failure here is reported as Word
            ' not being installed.
            COMApp = New Microsoft.Office.Interop.Word.Application()
            ' The raw interop object is wrapped in NetOffice. Both have to be released at the end:
            ' the wrapper by Dispose, the interop object by ReleaseComObject.
            wordApp = New NetOffice.WordApi.Application(Nothing, COMApp)
        Catch ex As Exception
            MessageOut("このPCには Word がインストールされていません" & vbCrLf &
                       "このため、" & fileName & " のデータは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
            If COMApp IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(COMApp)
            End If
            If Not (wordApp Is Nothing) Then
                wordApp.Dispose()
            End If
            Exit Sub
        End Try

        'コピー先のレンジオブジェクト取得
        Dim rngCpy As Range = shtCur.Range(shtCur.Cells(PdfRow, PdfCol), shtCur.Cells(PdfRow + PdfStep - 1, PdfCol))

        ' アクティブウインドウを非表示にしてブックを開く
        Dim strPdfFile As String
        Dim allCount As Integer
        Dim pdfCount As Integer
        Try
            With wordApp
                .Visible = True
                .WindowState = WdWindowState.wdWindowStateMinimize
                ' The third argument opens the document read-only.
                .Documents.Open(fileName, , True)
                ' The page count comes from Word's own pagination. Each loop pass exports the
                ' range From = To = pdfCount, so every page becomes its own file.
                allCount = CType(.ActiveDocument.Range().Information(Type:=WdInformation.wdNumberOfPagesInDocument), Integer)
                For pdfCount = 1 To allCount
                    strPdfFile = pdfName & "_(Page_" & pdfCount & ").pdf"

                    ' PDF に変換
                    .ActiveDocument.ExportAsFixedFormat(
                                dataPath & "\" & strPdfFile,
                                WdExportFormat.wdExportFormatPDF,
                                False,
                                WdExportOptimizeFor.wdExportOptimizeForPrint,
                                WdExportRange.wdExportFromTo,
                                pdfCount, pdfCount,
                                WdExportItem.wdExportDocumentContent,
                                True,
                                True,
                                WdExportCreateBookmarks.wdExportCreateHeadingBookmarks,
                                True,
                                True,
                                False)

                    ' rngCpyが貼り付ける行をオーバーする場合
                    ' 貼り付ける範囲を追加
                    maxRow += PdfStep
                    ' The row handling is the same as in Excel2Pdf: the first output uses the
                    ' existing block, and later ones copy it down first.
                    If maxRow > PdfRow Then

                        CopyRangeTask(rngCpy, shtCur.Cells(maxRow, PdfCol))
                    End If

                    ' コピー先のセルに値と色を設定
                    shtCur.Cells(maxRow, PdfCol).Value = strPdfFile
                Next
            End With

        Catch ex As Exception
            MessageOut("[" & fileName & "] のPDF変換ができませんでした。" & vbCrLf &
                       "このため、図データは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
        End Try

        With wordApp
            ' Closes the document without saving if it was opened, then quits the instance this
            ' method started.
            If .Documents.Count > 0 Then .ActiveDocument.Close(False)
            ' The instance is quit even after a failure. If Open failed, Documents.Count is 0 and
            ' nothing is closed first.
            .Quit()
        End With

        rngCpy.Dispose()
        wordApp.Dispose()

        ' The interop object is released last, after the NetOffice wrapper has been disposed.
        If System.Runtime.InteropServices.Marshal.IsComObject(COMApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(COMApp)
    End Sub

    ''' <summary>PowerPoint ファイルを Pdf に変換</summary>
    Private Sub Ppt2Pdf(
            ByVal fileName As String,
            ByVal dataPath As String,
            ByVal pdfName As String,
            ByVal shtCur As Worksheet,
            ByRef maxRow As Integer)

        Dim COMApp As Microsoft.Office.Interop.PowerPoint.Application = Nothing
        Dim pptApp As NetOffice.PowerPointApi.Application = Nothing

        ' PowerPointアプリケーションオブジェクト取得
        Try
            ' A new PowerPoint instance is started for every file. Any failure here is treated as
            ' PowerPoint not being installed.
            COMApp = New Microsoft.Office.Interop.PowerPoint.Application()
            pptApp = New NetOffice.PowerPointApi.Application(Nothing, COMApp)
        Catch ex As Exception
            MessageOut("このPCには PowerPoint がインストールされていません" & vbCrLf &
                       "このため、" & fileName & " のデータは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
            If COMApp IsNot Nothing Then
                System.Runtime.InteropServices.Marshal.ReleaseComObject(COMApp)
            End If
            If Not (pptApp Is Nothing) Then
                pptApp.Dispose()
            End If
            Exit Sub
        End Try

        'コピー先のレンジオブジェクト取得
        Dim rngCpy As Range = shtCur.Range(shtCur.Cells(PdfRow, PdfCol), shtCur.Cells(PdfRow + PdfStep - 1, PdfCol))

        ' アクティブウインドウを非表示にしてブックを開く
        With pptApp
            ' The instance is minimized before it is made visible.
            .WindowState = PpWindowState.ppWindowMinimized
            .Visible = NetOffice.OfficeApi.Enums.MsoTriState.msoTrue
        End With
        Dim pptx As NetOffice.PowerPointApi.Presentation = Nothing

        Dim strPdfFile As String
        Dim allCount As Integer
        Dim pdfCount As Integer
        Try
            ' A presentation that cannot be opened is reported below like a failed export.
            pptx = pptApp.Presentations.Open(fileName)
            pptApp.ActiveWindow.WindowState = PpWindowState.ppWindowMinimized
            With pptx
                ' Each slide becomes its own file, named with its slide number.
                allCount = .Slides.Count
                For pdfCount = 1 To allCount
                    strPdfFile = pdfName & "_(Page_" & pdfCount & ").pdf"

                    ' Without clearing, ranges added for earlier slides would stay in the list.
                    .PrintOptions.Ranges.ClearAll()             ' Rangeハンドルに対してMethodを追加するとメモリリーク。
                    ' The single range for slide pdfCount is passed to the export together with
                    ' ppPrintSlideRange, so only that slide is written.
                    Dim ranges = .PrintOptions.Ranges.Add(pdfCount, pdfCount)
                    ' PDF に変換
                    .ExportAsFixedFormat(
                                dataPath & "\" & strPdfFile,
                                PpFixedFormatType.ppFixedFormatTypePDF, , , , , , ranges, PpPrintRangeType.ppPrintSlideRange)
                    ranges.Dispose()    ' Rangesハンドル後始末。

                    ' rngCpyが貼り付ける行をオーバーする場合
                    ' 貼り付ける範囲を追加
                    maxRow += PdfStep
                    If maxRow > PdfRow Then

                        CopyRangeTask(rngCpy, shtCur.Cells(maxRow, PdfCol))
                    End If

                    ' コピー先のセルに値と色を設定
                    shtCur.Cells(maxRow, PdfCol).Value = strPdfFile
                Next
            End With

        Catch ex As Exception
            MessageOut("[" & fileName & "] のPDF変換ができませんでした。" & vbCrLf &
                       "このため、図データは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
        End Try

        If Not (pptx Is Nothing) Then
            With pptx
                ' Marking the presentation as saved lets Close run without the changed print
                ' ranges counting as unsaved edits.
                .Saved = NetOffice.OfficeApi.Enums.MsoTriState.msoTrue
                .Close()
            End With
        End If
        ' Quit runs even when Open or an export failed, so the instance started above does not
        ' stay open.
        pptApp.Quit()

        If Not (pptx Is Nothing) Then pptx.Dispose()
        pptApp.Dispose()
        rngCpy.Dispose()

        If System.Runtime.InteropServices.Marshal.IsComObject(COMApp) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(COMApp)
    End Sub

    ''' <summary>Pdf ファイルを Pdf に変換</summary>
    Private Sub Pdf2Pdf(
            ByVal fileName As String,
            ByVal dataPath As String,
            ByVal pdfName As String,
            ByVal shtCur As Worksheet,
            ByRef maxRow As Integer)

        ' QpdfツールのPath
        Dim currentPath As String = MyBook.Path
        ' The tool is looked for at MyBook.Path\bin\qpdf\qpdf.exe.
        Dim qpdfPath As String = System.IO.Path.Combine(currentPath, "bin")
        qpdfPath = System.IO.Path.Combine(qpdfPath, "qpdf")
        qpdfPath = System.IO.Path.Combine(qpdfPath, "qpdf.exe")
        ' With vbDirectory, Dir also returns the name of an existing file, so this only checks
        ' that the path exists.
        If Dir(qpdfPath, vbDirectory) = "" Then
            MessageOut("Dataフォルダー下のbinフォルダーに qpdf.exe がありません" & vbCrLf &
                       "このため、[" + fileName + "] のデータは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
            Exit Sub
        End If

        ' PDFファイル配下にコピー
        Dim destinationPath As String = System.IO.Path.Combine(dataPath, pdfName)
        ' The PDF is copied into the data folder under its own name first, and the copy is deleted at
        ' the end. When the source already is that path, the copy is skipped, since a file cannot be
        ' copied onto itself, and the user's file is kept.
        If destinationPath <> fileName Then
            Try
                FileCopy(fileName, destinationPath)
            Catch ex As Exception
                MessageOut("[" & fileName & "] のPDF変換ができませんでした。" & vbCrLf &
                           "このため、図データは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
                Exit Sub
            End Try
        End If

        ' コピー先のレンジオブジェクト取得
        Dim rngCpy As Range = shtCur.Range(shtCur.Cells(PdfRow, PdfCol), shtCur.Cells(PdfRow + PdfStep - 1, PdfCol))

        ' PDF に変換
        Dim arguments As String
        ' The page count is read from the copy in the data folder.
        Dim pdfPageCount As Integer = GetPdfPageCount(qpdfPath, destinationPath)
        Dim strPdfFile As String

        ' This branch covers both a count of 0 and the -1 that GetPdfPageCount returns on failure.
        ' In either case no rows are written.
        If pdfPageCount <= 0 Then
            MessageOut("[" & fileName & "] のPDF化で構成ページ数の取得に失敗しました。" & vbCrLf &
                       "このため、図データは作成されません。", MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
        Else
            For pdfCount As Integer = 1 To pdfPageCount
                strPdfFile = pdfName & "_(Page_" & pdfCount & ").pdf"
                ' qpdf starts an empty PDF, takes page pdfCount to pdfCount from the copy, and
                ' writes the result. For page 2 of a.pdf the arguments are --empty --pages
                ' "<data>\a.pdf" 2-2 -- "<data>\a.pdf_(Page_2).pdf".
                arguments = String.Format("--empty --pages ""{0}"" {1}-{2} -- ""{3}""",
                            destinationPath, pdfCount, pdfCount, System.IO.Path.Combine(dataPath, strPdfFile))
                If Not RunQpdf(qpdfPath, arguments) Then
                    MessageOut("[" & fileName & "] の " & pdfCount & " ページ目のデータ作成ができませんでした。",
                               MessageBoxButtons.OK, "Info", MessageBoxIcon.Exclamation)
                    ' A failed page still takes its row but leaves the cell empty. This keeps the
                    ' rows of later pages in line with their page numbers.
                    strPdfFile = ""
                End If

                ' rngCpyが貼り付ける行をオーバーする場合
                ' 貼り付ける範囲を追加
                maxRow += PdfStep
                If maxRow > PdfRow Then

                    CopyRangeTask(rngCpy, shtCur.Cells(maxRow, PdfCol))
                End If

                ' コピー先のセルに値と色を設定
                shtCur.Cells(maxRow, PdfCol).Value = strPdfFile
            Next
        End If
        ' The temporary copy is deleted only if one was made, so a file picked directly from the
        ' data folder is left in place.
        If destinationPath <> fileName Then Kill(destinationPath)
        If Not (rngCpy Is Nothing) Then
            rngCpy.Dispose()
        End If
    End Sub

    ' PDFの総ページ数を取得
    Private Function GetPdfPageCount(qpdfPath As String, pdfFile As String) As Integer
        Try
            ' --show-npages makes qpdf print only the page count. Output is redirected so it can
            ' be read here, and no console window is shown.
            Dim psi As New ProcessStartInfo(qpdfPath, $"--show-npages ""{pdfFile}""") With {
                .RedirectStandardOutput = True,
                .UseShellExecute = False,
                .CreateNoWindow = True
            }
            Using p = Process.Start(psi)
                ' Reading all of the output before WaitForExit stops the child process from
                ' blocking on a full output pipe.
                Dim output = p.StandardOutput.ReadToEnd()
                p.WaitForExit()
                Dim count As Integer
                ' Output that does not parse as an integer falls through to -1, the same value
                ' returned when the tool cannot be started.
                If Integer.TryParse(output.Trim(), count) Then
                    Return count
                End If
            End Using
        Catch ex As Exception
            ' エラー時は -1 を返す
        End Try
        Return -1
    End Function

    ' qpdf.exeの実行
    Private Function RunQpdf(qpdfPath As String, arguments As String) As Boolean
        Try
            ' Output is not redirected here, because only the exit code is checked.
            Dim psi As New ProcessStartInfo(qpdfPath, arguments) With {
                .UseShellExecute = False,
                .CreateNoWindow = True
            }
            Using proc = Process.Start(psi)
                proc.WaitForExit()
                ' qpdf exits with 0 on success, with 3 when it wrote the page with warnings, and with 2
                ' on errors.
                Return proc.ExitCode = 0 OrElse proc.ExitCode = 3
            End Using
        Catch ex As Exception
            ' If the process cannot be started, that counts as a failed page, the same as an error
            ' exit code.
            Return False
        End Try
    End Function

End Class
