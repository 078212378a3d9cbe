''' <summary>
''' Exercises the each-sheet menu: Button1 merges and Button2 unmerges the selection, and FileButton
''' turns picked files into one PDF per page in the run's Data folder and lists their names down
''' column CD. Pick arms a timer-driven answer for the file dialog before Attach clicks the button,
''' because the dialog is shown during that click. GiveQpdf links the system qpdf into the run
''' folder as bin/qpdf/qpdf.exe; without that link the program reports qpdf as missing, as the
''' second file test shows.
''' </summary>
Public Class MenuTests

    <Fact>
    Public Sub MergeAndUnmergeTheSelectedCells()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("select A1:B2")
            run.Click("Button1")
            Dim merged = Assert.Single(run.Sheet().Merges)
            ' A1:B2 spans rows 1 to 2 and columns 1 to 2, which gives 1, 1, 2, 2.
            Assert.Equal({1, 1, 2, 2}, {merged.Row1, merged.Col1, merged.Row2, merged.Col2})
            Assert.True(run.Sheet().IsProtected)
            run.Click("Button2")
            Assert.Empty(run.Sheet().Merges)
            Assert.True(run.Sheet().IsProtected)
        End Using
    End Sub

    <Fact>
    Public Sub MergeAndUnmergeKeepToTheSlideAreaOfContentSheetsAndWaitForCellEditing()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("select AD30:AE31")
            run.Click("Button1")
            ' The two buttons word their refusal differently for the same selection, and AE1:AF2
            ' at the top of the sheet is refused just like the lower one.
            Assert.Equal("選択領域が画面領域をはみ出しています。" & vbCrLf, run.Messages())
            run.Click("Button2")
            Assert.Equal("選択領域は画面外です。" & vbCrLf, run.Messages())
            run.Excel.Run("select AE1:AF2")
            run.Click("Button1")
            Assert.Equal("選択領域が画面領域をはみ出しています。" & vbCrLf, run.Messages())
            Assert.Empty(run.Sheet().Merges)

            run.Excel.Run("edit A1:B2")
            run.Click("Button1")
            Assert.Equal("セルの編集を終了してから操作してください。" & vbCrLf, run.Messages())
            Assert.Empty(run.Sheet().Merges)

            ' The menu is hidden on the other fixed sheets, but its buttons still leave them alone.
            run.Excel.Run("sheet 使い方")
            run.Excel.Run("select A1:B2")
            run.Click("Button1")
            Assert.Empty(run.Sheet().Merges)
            Assert.Equal("", run.Messages())
        End Using
    End Sub

    ''' <summary>Picks the files in the file dialog, as a user types them into its name box.</summary>
    Private Shared Sub Pick(ParamArray files As String())
        BoardRun.Answer(Of Form)(
            Sub(dialog)
                ' Only a control whose type is exactly ComboBox counts, and the last such one
                ' takes the names; each name is quoted and the names are joined by spaces, so a
                ' path containing a space stays whole.
                BoardRun.Controls(Of ComboBox)(dialog).Last(Function(c) c.GetType() Is GetType(ComboBox)).Text = String.Join(" ", files.Select(Function(f) """" & f & """"))
                BoardRun.Controls(Of Button)(dialog).First(Function(b) b.Text = "Open").PerformClick()
            End Sub, "DialogForm")
    End Sub

    Private Shared Function Attach(run As BoardRun, ParamArray files As String()) As String()
        run.Excel.Run("sheet スライド1")
        ' Relative names resolve against the data folder under the working directory; a name that
        ' is already rooted, as in the second file test, comes out of Path.Combine unchanged.
        Pick(files.Select(Function(f) Path.GetFullPath(Path.Combine("data", f))).ToArray())
        run.Click("FileButton")
        ' Ten cells are read although at most nine names are expected, so a trailing Nothing shows
        ' that the list stops where the names do.
        Return Enumerable.Range(0, 10).Select(Function(n) run.Cell("CD" & (SharedCommonClass.PdfRow + n * SharedCommonClass.PdfStep))).ToArray()
    End Function

    Private Shared Sub GiveQpdf(run As BoardRun)
        Directory.CreateDirectory(Path.Combine(run.Folder, "bin", "qpdf"))
        Process.Start("ln", $"-s /usr/bin/qpdf ""{Path.Combine(run.Folder, "bin", "qpdf", "qpdf.exe")}""").WaitForExit()
    End Sub

    <Fact>
    Public Sub AttachedFilesBecomeOnePdfPerPageListedDownThePdfColumn()
        File.Copy("Board.xml", Path.Combine("data", "Board.xml"), True)
        Using run As New BoardRun()
            ' Without the licence the file button does nothing, as the last test checks.
            SharedCommonClass.LicenseOK = True
            GiveQpdf(run)
            ' A red name left by an earlier attach must come back black, and the word already in
            ' CD6 must survive.
            run.Sheet("スライド1").Range("CD29").Value = "old.pdf"
            run.Sheet("スライド1").Range("CD29").Font.Color = RGB(255, 0, 0)
            run.Sheet("スライド1").Range("CD6").Value = "ページ"
            ' two.pdf is built from the placeholder page taken twice, so it has two pages.
            Process.Start("qpdf", $"--empty --pages ""{PlaceholderPage(run)}"" ""{PlaceholderPage(run)}"" -- data/two.pdf").WaitForExit()

            Dim names = Attach(run, "sheets.xlsx", "Board.xml", "pages.docx", "slides.pptx", "two.pdf")

            ' Pages per file: the workbook 2, the document 2, the presentation 3 slides and the
            ' PDF 2, nine in all; Board.xml is picked too but adds no name and no message.
            Dim expected = {"sheets.xlsx_(Page_1).pdf", "sheets.xlsx_(Page_2).pdf", "pages.docx_(Page_1).pdf", "pages.docx_(Page_2).pdf",
                            "slides.pptx_(Page_1).pdf", "slides.pptx_(Page_2).pdf", "slides.pptx_(Page_3).pdf", "two.pdf_(Page_1).pdf", "two.pdf_(Page_2).pdf"}
            Assert.Equal(expected.Concat({Nothing}), names)
            Assert.Equal(0.0, run.Sheet().Range("CD29").Font.Color)
            Assert.Equal({"ページ", "ページ", "ページ"}, {run.Cell("CD6"), run.Cell("CD9"), run.Cell("CD30")})
            Assert.Equal(expected.OrderBy(Function(f) f, StringComparer.Ordinal), Directory.GetFiles(run.DataFolder).Select(Function(f) Path.GetFileName(f)).OrderBy(Function(f) f, StringComparer.Ordinal))
            ' qpdf --check exits with 0 only for a well-formed PDF; its output is redirected so it
            ' does not mix into the test output.
            Assert.All(expected, Sub(f) Assert.Equal(0, Process.Start(New ProcessStartInfo("qpdf", $"--check ""{Path.Combine(run.DataFolder, f)}""") With {.UseShellExecute = False, .RedirectStandardOutput = True}).WaitExitCode()))
            Assert.Equal("", run.Messages())
            Assert.True(run.Sheet().IsProtected)
        End Using
    End Sub

    Private Shared Function PlaceholderPage(run As BoardRun) As String
        Dim pageFile = Path.Combine(run.Folder, "page.pdf")
        Dim wb = New NetOffice.ExcelApi.Application().Workbooks.Open(Path.Combine(run.Folder, "Board.xml"))
        CType(wb.Sheets(1), NetOffice.ExcelApi.Worksheet).ExportAsFixedFormat(NetOffice.ExcelApi.Enums.XlFixedFormatType.xlTypePDF, pageFile)
        Return pageFile
    End Function

    <Fact>
    Public Sub FilesThatCannotBeTurnedIntoPdfAreReportedAndTheRestGoOn()
        File.WriteAllText(Path.Combine("data", "broken.docx"), "not a document")
        File.WriteAllText(Path.Combine("data", "broken.xlsx"), "not a workbook")
        File.WriteAllText(Path.Combine("data", "broken.pptx"), "not a presentation")
        ' This is a Word package under a .pdf name, so it is not a PDF.
        File.Copy(Path.Combine("data", "pages.docx"), Path.Combine("data", "scan.pdf"), True)
        Using run As New BoardRun()
            SharedCommonClass.LicenseOK = True
            Dim names = Attach(run, "broken.docx", "scan.pdf", "broken.xlsx", "broken.pptx", "pages.docx")
            Dim dataFolder = Path.GetFullPath("data")
            ' Messages come in pick order; without qpdf the fake PDF is reported for the missing
            ' qpdf.exe rather than for its content, and pages.docx still goes through.
            Assert.Equal("[" & dataFolder & "/broken.docx] のPDF変換ができませんでした。" & vbCrLf & "このため、図データは作成されません。" & vbCrLf &
                         "Dataフォルダー下のbinフォルダーに qpdf.exe がありません" & vbCrLf & "このため、[" & dataFolder & "/scan.pdf] のデータは作成されません。" & vbCrLf &
                         "[" & dataFolder & "/broken.xlsx] のPDF変換ができませんでした。" & vbCrLf & "このため、図データは作成されません。" & vbCrLf &
                         "[" & dataFolder & "/broken.pptx] のPDF変換ができませんでした。" & vbCrLf & "このため、図データは作成されません。" & vbCrLf, run.Messages())
            Assert.Equal({"pages.docx_(Page_1).pdf", "pages.docx_(Page_2).pdf", Nothing}, names.Take(3))
            Assert.True(run.Sheet().IsProtected)

            ' With qpdf, a file it cannot count pages of gives no rows either; a PDF picked from the
            ' Data folder itself is split and kept.
            GiveQpdf(run)
            Dim own = Path.Combine(run.DataFolder, "own.pdf")
            File.Copy(PlaceholderPage(run), own)
            ' own is already rooted, so Attach passes it through unchanged, and the file is picked
            ' from inside the Data folder.
            names = Attach(run, "scan.pdf", own)
            Assert.StartsWith("[" & dataFolder & "/scan.pdf] のPDF化で構成ページ数の取得に失敗しました。", run.Messages())
            Assert.Equal({"own.pdf_(Page_1).pdf", Nothing}, names.Take(2))
            ' The unreadable PDF is not copied into the Data folder, and the picked own.pdf is not
            ' removed after splitting.
            Assert.False(File.Exists(Path.Combine(run.DataFolder, "scan.pdf")))
            Assert.True(File.Exists(own))
        End Using
    End Sub

    <Fact>
    Public Sub WithoutTheLicenceTheFileButtonDoesNothing()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Click("FileButton")
            Assert.False(Directory.Exists(run.DataFolder))
        End Using
    End Sub

End Class
