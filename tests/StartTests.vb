''' <summary>
''' Tests the workbook's start-up as driven by BoardRun, whose licence callback gets each
''' LicenseForm shown and answers it by setting the text and clicking buttons. The tests check the
''' prompt text, the start messages, and that LicenseOK stays False when the key is cancelled,
''' refused or belongs to another machine. They also check the sheet list written under H3 of 作成 and
''' which menu is visible on each sheet. When a fixed sheet is missing, the workbook ends and the
''' book file stays unchanged.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub StartAsksForTheLicenceShowsTheMenusAndListsTheSheets()
        Dim label As String = Nothing
        ' The callback reads the first prompt and cancels, so start-up goes on unlicensed.
        Using run As New BoardRun(licence:=Sub(form)
                                               label = form.Label1.Text
                                               form.ButtonCancel.PerformClick()
                                           End Sub)
            Assert.Equal("ライセンスキーを入力してください", label)
            ' StartMessages gathers every message shown, each ending in vbCrLf, so the order and
            ' count of messages are checked too.
            Assert.Equal("[天気予報]と[PDF化]の設定は使用できません" & vbCrLf & "かんたんデジタル掲示板を開始します" & vbCrLf, run.StartMessages)
            Assert.False(SharedCommonClass.LicenseOK)
            ' Range(3, 6) gives rows 3 to 8, so six sheet names in book order are expected in
            ' H3:H8, and an empty H9 shows that the list ends there.
            Assert.Equal({"使い方", "作成", "天気予報", "週間天気予報", "ブランク", "スライド1"},
                         Enumerable.Range(3, 6).Select(Function(r) run.Cell("H" & r, "作成")))
            Assert.Null(run.Cell("H9", "作成"))
            ' The active sheet decides the menu: a slide sheet shows InstMenuEach, 作成 shows
            ' InstMenuMake, and 天気予報 shows neither.
            run.Excel.Run("sheet スライド1")
            Assert.True(SharedCommonClass.InstMenuEach.Visible)
            Assert.False(SharedCommonClass.InstMenuMake.Visible)
            run.Excel.Run("sheet 作成")
            Assert.True(SharedCommonClass.InstMenuMake.Visible)
            Assert.False(SharedCommonClass.InstMenuEach.Visible)
            run.Excel.Run("sheet 天気予報")
            Assert.False(SharedCommonClass.InstMenuMake.Visible Or SharedCommonClass.InstMenuEach.Visible)
        End Using
    End Sub

    <Fact>
    Public Sub AWrongOrEmptyKeyIsRefusedAndAskedForAgainUntilCancelled()
        ' The form is shown three times: a wrong key, an empty key, and Nothing, which makes the
        ' callback cancel.
        Dim keys As New Queue(Of String)({"wrong key", "", Nothing})
        Dim labels As New List(Of String)
        Dim answer As Action(Of LicenseForm) = Nothing
        answer = Sub(form)
                     labels.Add(form.Label1.Text)
                     Dim key = keys.Dequeue()
                     If key Is Nothing Then
                         form.ButtonCancel.PerformClick()
                         Return
                     End If
                     ' Before it clicks OK, the callback registers itself again, so the prompt
                     ' that follows a refused key is answered by the same callback.
                     BoardRun.Answer(answer)
                     form.TextBox1.Text = key
                     form.ButtonOK.PerformClick()
                 End Sub
        Using run As New BoardRun(licence:=answer)
            Assert.Equal({"ライセンスキーを入力してください", "再度ライセンスキーを入力してください", "再度ライセンスキーを入力してください"}, labels)
            ' Each refused key adds one error line before the unlicensed notice.
            Assert.Equal("ライセンスキーが正しくありません" & vbCrLf & "ライセンスキーが正しくありません" & vbCrLf &
                         "[天気予報]と[PDF化]の設定は使用できません" & vbCrLf & "かんたんデジタル掲示板を開始します" & vbCrLf, run.StartMessages)
            Assert.False(SharedCommonClass.LicenseOK)
            Assert.Null(run.Cell("L1", "作成"))
        End Using
    End Sub

    <Fact>
    Public Sub ALicenceCellOfAnotherMachineAsksAgain()
        Dim label As String = Nothing
        ' Moving the licence cell from column 11 to 12 with another value makes the stored licence
        ' not match, so even the first prompt is the 'again' one.
        Using run As New BoardRun(Function(board) board.Replace("<Cell ss:Index=""11""><Data ss:Type=""String"">ライセンス</Data></Cell>",
                                                                "<Cell ss:Index=""12""><Data ss:Type=""String"">別のPCのライセンス</Data></Cell>"),
                                  Sub(form)
                                      label = form.Label1.Text
                                      form.ButtonCancel.PerformClick()
                                  End Sub)
            Assert.Equal("再度ライセンスキーを入力してください", label)
            Assert.False(SharedCommonClass.LicenseOK)
        End Using
    End Sub

    <Fact>
    Public Sub ABoardWithoutAFixedSheetSaysSoAndEndsUnsaved()
        ' Singleline lets .*? cross line breaks, and the lazy match removes only the 週間天気予報
        ' worksheet element.
        Dim withoutWeekly = Text.RegularExpressions.Regex.Replace(File.ReadAllText("Board.xml"), "<Worksheet ss:Name=""週間天気予報"">.*?</Worksheet>", "",
                                                                  Text.RegularExpressions.RegexOptions.Singleline)
        Using run As New BoardRun(Function(board) withoutWeekly)
            Assert.Equal("本システムの削除禁止シートがないため終了します。" & vbCrLf, run.StartMessages)
            Assert.True(run.Excel.Ended)
            ' The book file still equals the XML it was given, which shows that the workbook ended
            ' without saving.
            Assert.Equal(withoutWeekly, File.ReadAllText(run.BookFile))
        End Using
    End Sub

End Class
