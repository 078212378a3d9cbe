''' <summary>
''' Checks that double-clicking a page-file name in column CD of a content sheet embeds that page as
''' a bordered picture beside column CF, and that missing files, other cells and the fixed sheets
''' other than ブランク embed nothing. PageFile writes a minimal PDF into the run's Data folder and
''' returns its bare name, so a test can type that name into a cell; the file must exist before the
''' double-click.
''' </summary>
Public Class EmbedTests

    Private Shared Function PageFile(run As BoardRun, name As String) As String
        Directory.CreateDirectory(run.DataFolder)
        File.WriteAllText(Path.Combine(run.DataFolder, name), "%PDF-1.4")
        Return name
    End Function

    <Fact>
    Public Sub DoubleClickEmbedsThePageAsAPictureBesideItsName()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("type CD5 " & PageFile(run, "a.pdf_(Page_1).pdf"))
            run.Excel.Run("type CD8 " & PageFile(run, "a.pdf_(Page_2).pdf"))
            run.Excel.Run("dblclick CD5")
            run.Excel.Run("dblclick CD8")
            ' A second double-click on CD5 adds no third shape, since the list below holds exactly
            ' two.
            run.Excel.Run("dblclick CD5")

            Dim shapes = run.Sheet().ShapeList
            Assert.Equal({"DocXls1", "DocXls2"}, shapes.Select(Function(s) s.Name))
            Dim cf = run.Sheet().Range("CF5")
            ' The left edge moves 5 points per row of the clicked cell, so row 5 gives CF.Left +
            ' 25 and row 8 gives CF.Left + 40; the picture is 260 by 364, which is 0.65 of 400 by
            ' 560.
            Assert.Equal({cf.Top, cf.Left + 5 * 5, 400 * 0.65F, 560 * 0.65F}, {shapes(0).Top, shapes(0).Left, shapes(0).Width, shapes(0).Height})
            Assert.Equal({run.Sheet().Range("CF8").Top, cf.Left + 8 * 5}, {shapes(1).Top, shapes(1).Left})
            Assert.Equal({NetOffice.OfficeApi.Enums.MsoTriState.msoTrue, RGB(51, 51, 51)}, {shapes(0).Line.Visible, shapes(0).Line.ForeColor.RGB})
            Assert.Equal(CDbl(RGB(255, 0, 0)), run.Sheet().Range("CD5").Font.Color)
            Assert.Null(SharedCommonClass.MyApp.Root.Clipboard)
            Assert.True(run.Sheet().IsProtected)
            Assert.Equal("", run.Messages())
        End Using
    End Sub

    <Fact>
    Public Sub OnlyAPageNameOfAContentSheetWhoseFileIsThereEmbeds()
        Using run As New BoardRun()
            run.Excel.Run("sheet スライド1")
            run.Excel.Run("type CD5 missing.pdf")
            run.Excel.Run("dblclick CD5")
            Assert.StartsWith("指定ファイルのデータを作成できませんでした。", run.Messages())
            Assert.Equal(0.0, run.Sheet().Range("CD5").Font.Color)

            Dim name = PageFile(run, "b.pdf_(Page_1).pdf")
            For Each place In {"スライド1 CE5", "スライド1 CD2", "作成 CD5", "使い方 CD5", "天気予報 CD5", "週間天気予報 CD5"}
                Dim sheetAndCell = place.Split(" "c)
                run.Excel.Run("sheet " & sheetAndCell(0))
                run.Excel.Run("type " & sheetAndCell(1) & " " & name)
                ' This is set to true before each double-click so the check below sees the
                ' double-click itself hide the menu on every sheet but 作成.
                SharedCommonClass.InstMenuMake.Visible = True
                run.Excel.Run("dblclick " & sheetAndCell(1))
                Assert.Empty(run.Sheet().ShapeList)
                ' The double-click also shows or hides the menus for the sheet.
                Assert.Equal(sheetAndCell(0) = "作成", SharedCommonClass.InstMenuMake.Visible)
            Next
            run.Excel.Run("sheet ブランク")
            run.Excel.Run("type CD5 " & name)
            run.Excel.Run("dblclick CD5")
            Assert.Equal("DocXls1", Assert.Single(run.Sheet().ShapeList).Name)
        End Using
    End Sub

End Class
