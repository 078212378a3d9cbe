Public Class StartTests

    <Fact>
    Public Sub StartAsksForTheLicenceShowsTheMenusAndListsTheSheets()
        Dim label As String = Nothing
        Using run As New BoardRun(licence:=Sub(form)
                                               label = form.Label1.Text
                                               form.ButtonCancel.PerformClick()
                                           End Sub)
            Assert.Equal("ライセンスキーを入力してください", label)
            Assert.Equal("[天気予報]と[PDF化]の設定は使用できません" & vbCrLf & "かんたんデジタル掲示板を開始します" & vbCrLf, run.StartMessages)
            Assert.False(SharedCommonClass.LicenseOK)
            Assert.Equal({"使い方", "作成", "天気予報", "週間天気予報", "ブランク", "スライド1"},
                         Enumerable.Range(3, 6).Select(Function(r) run.Cell("H" & r, "作成")))
            Assert.Null(run.Cell("H9", "作成"))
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

End Class
