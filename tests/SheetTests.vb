''' <summary>The guards of the fixed sheets and the sheet list, and closing the board.</summary>
Public Class SheetTests

    ' Two more content sheets, and スライド2 twice in the slide list.
    Private Shared Function MoreSlides(board As String) As String
        ' Replace acts on every match in the file, so this relies on Board.xml writing those rows
        ' exactly as Row ss:Index="6" and "7"; the added cells put スライド2 in column B of those
        ' rows, which the tests read as B6 and B7 on 作成.
        Return board.Replace("</Workbook>", "<Worksheet ss:Name=""スライド2""/><Worksheet ss:Name=""スライド3""/></Workbook>").
            Replace("<Row ss:Index=""6"">", "<Row ss:Index=""6""><Cell ss:Index=""2""><Data ss:Type=""String"">スライド2</Data></Cell>").
            Replace("<Row ss:Index=""7"">", "<Row ss:Index=""7""><Cell ss:Index=""2""><Data ss:Type=""String"">スライド2</Data></Cell>")
    End Function

    Private Shared Function SheetNames(run As BoardRun) As String()
        Return run.Excel.Book.SheetList.Select(Function(s) s.Name).ToArray()
    End Function

    ''' <summary>The sheet-name table on 作成, and the collection it is written from.</summary>
    Private Shared Function Table(run As BoardRun) As String()
        ' Rows 3 to 11 of column H are read and cut at the first empty cell; comparing them with
        ' SheetNameCollection checks that the table and the collection agree.
        Dim names = Enumerable.Range(3, 9).Select(Function(r) run.Cell("H" & r, "作成")).TakeWhile(Function(n) n IsNot Nothing).ToArray()
        Assert.Equal(names, SharedCommonClass.SheetNameCollection.Cast(Of String)())
        Return names
    End Function

    ''' <summary>
    ''' These are the fixed sheets in sheet-tab order, and content sheets follow them.
    ''' </summary>
    Private Shared ReadOnly Fixed As String() = {"使い方", "作成", "天気予報", "週間天気予報", "ブランク"}

    <Fact>
    Public Sub ASheetAddedWithThePlusTabIsRemovedAgain()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            ' add imitates the plus tab; the new sheet is deleted, and both the tab list and the
            ' table end up as before.
            run.Excel.Run("add")
            Assert.Equal("シートタブ右側の＋ボタンクリックなど手動操作によるシート追加/挿入はできません。" & vbCrLf, run.Messages())
            Assert.Equal(Fixed.Concat({"スライド1"}), SheetNames(run))
            Assert.Equal(Fixed.Concat({"スライド1"}), Table(run))
        End Using
    End Sub

    <Fact>
    Public Sub ASheetCopiedByHandIsRemovedAgain()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("copy")
            Assert.Equal("シートを手動操作でコピーしたため、コピーしたシートを削除します。" & vbCrLf & "[シートコピー] ボタンを使用してください。" & vbCrLf, run.Messages())
            Assert.Equal(Fixed.Concat({"スライド1"}), SheetNames(run))
            Assert.Equal(Fixed.Concat({"スライド1"}), Table(run))
        End Using
    End Sub

    <Fact>
    Public Sub ARenamedContentSheetIsFollowedAndARenamedFixedSheetGetsItsNameBack()
        Using run As New BoardRun(AddressOf MoreSlides)
            run.Excel.Run("sheet スライド2")
            run.Excel.Run("rename お知らせ")
            run.Excel.Run("sheet 作成")
            Assert.Equal(Fixed.Concat({"スライド1", "お知らせ", "スライド3"}), Table(run))
            ' Both slide-list rows that named スライド2 follow the rename.
            Assert.Equal({"スライド1", "お知らせ", "お知らせ"}, {run.Cell("B5"), run.Cell("B6"), run.Cell("B7")})

            ' A cell typed on the renamed sheet finds the rename too.
            run.Excel.Run("sheet スライド3")
            run.Excel.Run("rename 行事")
            run.Excel.Run("type A1 運動会")
            Assert.Equal(Fixed.Concat({"スライド1", "お知らせ", "行事"}), Table(run))
            Assert.Equal("", run.Messages())

            run.Excel.Run("sheet 天気予報")
            run.Excel.Run("rename 天気")
            run.Excel.Run("sheet スライド1")
            ' Renaming a fixed sheet is refused, and its old name comes back in both the tab list
            ' and the table.
            Assert.Equal("重要なシートの削除や名前の変更はできません。" & vbCrLf, run.Messages())
            Assert.Equal(Fixed.Concat({"スライド1", "お知らせ", "行事"}), SheetNames(run))
            Assert.Equal(Fixed.Concat({"スライド1", "お知らせ", "行事"}), Table(run))
        End Using
    End Sub

    <Fact>
    Public Sub ADeletedContentSheetLeavesTheListsAndADeletedFixedSheetEndsTheSession()
        Using run As New BoardRun(AddressOf MoreSlides)
            run.Excel.Run("sheet スライド2")
            run.Excel.Run("delete")
            Assert.Equal(Fixed.Concat({"スライド1", "スライド3"}), Table(run))
            ' Deleting スライド2 empties both of its slide-list rows, while B5 for スライド1 stays.
            Assert.Equal({"スライド1", Nothing, Nothing}, {run.Cell("B5", "作成"), run.Cell("B6", "作成"), run.Cell("B7", "作成")})
            Assert.Equal("", run.Messages())

            ' The board file is read before the fixed sheet is deleted, so the later comparison
            ' shows that the session ended without saving.
            Dim board = File.ReadAllBytes(run.BookFile)
            run.Excel.Run("sheet ブランク")
            run.Excel.Run("delete")
            Assert.Equal("本システムの削除禁止シートを削除したため終了します。" & vbCrLf, run.Messages())
            Assert.True(run.Excel.Ended)
            Assert.True(SharedCommonClass.InstMenuEach.IsDisposed And SharedCommonClass.InstMenuMake.IsDisposed)
            Assert.Equal(board, File.ReadAllBytes(run.BookFile))
        End Using
    End Sub

    Private Shared Function Close(run As BoardRun, answer As DialogResult) As String
        Dim caption As String = Nothing
        ' The answer is armed before close runs, because the message box is shown during that
        ' call; the box's caption is kept so the test can check which question was asked.
        BoardRun.Answer(Of Form)(Sub(box)
                                     caption = box.Text
                                     box.DialogResult = answer
                                 End Sub, "MessageBoxForm")
        run.Excel.Run("close")
        Return caption
    End Function

    <Fact>
    Public Sub ClosingAsksWhetherToSave()
        Using run As New BoardRun()
            ' Outside batch mode, closing asks through a message box instead of writing
            ' Result.txt.
            SharedCommonClass.Batch = False
            Dim board = File.ReadAllBytes(run.BookFile)
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("type A2 運動会")
            ' Cancel keeps the session open and the menus alive.
            Assert.Equal("終了処理", Close(run, DialogResult.Cancel))
            Assert.False(run.Excel.Ended Or SharedCommonClass.InstMenuEach.IsDisposed)
            Close(run, DialogResult.No)
            Assert.True(run.Excel.Ended)
            ' No ends the session and leaves the file as it was, even though A2 was typed.
            Assert.Equal(board, File.ReadAllBytes(run.BookFile))
        End Using

        Using run As New BoardRun()
            SharedCommonClass.Batch = False
            Directory.CreateDirectory(run.DataFolder)
            ' Two files are named like page files and one is not; only keep.pdf survives the
            ' saving close, even though a.pdf_(Page_1).pdf is still named on ブランク.
            For Each name In {"a.pdf_(Page_1).pdf", "b.docx_(Page_2).pdf", "keep.pdf"}
                File.WriteAllText(Path.Combine(run.DataFolder, name), "")
            Next
            For Each place In {"スライド1 CD5", "スライド1 CD8", "ブランク CD5"}
                Dim sheetAndCell = place.Split(" "c)
                run.Excel.Run("sheet " & sheetAndCell(0))
                run.Excel.Run("type " & sheetAndCell(1) & " a.pdf_(Page_1).pdf")
            Next
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("type A2 運動会")
            run.Excel.Run("select A1:B2")
            run.Click("Button1")
            Close(run, DialogResult.Yes)
            Assert.True(run.Excel.Ended)
            Assert.Equal({"keep.pdf"}, Directory.GetFiles(run.DataFolder).Select(Function(f) Path.GetFileName(f)))

            Dim saved = New NetOffice.ExcelApi.Application().Workbooks.Open(run.BookFile)
            Dim slide As NetOffice.ExcelApi.Worksheet = saved.Sheets("スライド1")
            ' The saved スライド1 keeps the typed A2 and the CD4 heading but loses the page names in
            ' CD5 and CD8, while ブランク keeps its CD5 name.
            Assert.Equal({"運動会", Nothing, Nothing, "PDFファイル名", "a.pdf_(Page_1).pdf"},
                         {slide.Range("A2").Value, slide.Range("CD5").Value, slide.Range("CD8").Value, slide.Range("CD4").Value, saved.Sheets("ブランク").Range("CD5").Value})
            ' The merge made by Button1 is saved.
            Assert.Single(slide.Merges)
            Assert.Equal(SheetNames(run), saved.SheetList.Select(Function(s) s.Name))
        End Using
    End Sub

    <Fact>
    Public Sub InBatchModeClosingWritesTheMessagesToResultTxtWithoutAsking()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("add")
            ' The messages from add are read without clearing them, since close must write them to
            ' Result.txt.
            Dim expected = SharedCommonClass.MsgBatch
            run.Excel.Run("close")
            Assert.True(run.Excel.Ended)
            ' The file is read as Shift-JIS and must equal the messages exactly, and afterwards
            ' the batch messages are empty.
            Assert.Equal(expected, File.ReadAllText(Path.Combine(run.DataFolder, "Result.txt"), Text.Encoding.GetEncoding("shift_jis")))
            Assert.Equal("", SharedCommonClass.MsgBatch)
        End Using
    End Sub

End Class
