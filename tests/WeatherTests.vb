Imports System.Reflection

''' <summary>The area picker, against the JMA feed stand-in served on 127.0.0.1 by the test.</summary>
Public Class WeatherTests

    ''' <summary>
    ''' Chosen once for the class, so every test and the shared constructor use the same port.
    ''' </summary>
    Private Shared ReadOnly Port As Integer = FreePort()

    Shared Sub New()
        ' This runs before any test, so the feed URL already points at regular.xml on the local
        ' server that Serve starts.
        Environment.SetEnvironmentVariable("JMA_FEED_URL", $"http://127.0.0.1:{Port}/regular.xml")
    End Sub

    Private Shared Function FreePort() As Integer
        ' Port 0 makes the OS assign a free loopback port, and stopping the listener releases it
        ' so the server can bind it.
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        FreePort = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        listener.Stop()
    End Function

    Private Shared Function Serve() As Process
        ' Serves the jma directory with python's http.server, then tries to connect up to 100
        ' times, 100 ms apart (about 10 seconds), and returns the process whether or not a
        ' connection ever succeeded.
        Serve = Process.Start(New ProcessStartInfo("python3", $"-m http.server {Port} --bind 127.0.0.1 --directory jma") With {
                              .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        For n = 1 To 100
            Try
                Using client As New Net.Sockets.TcpClient("127.0.0.1", Port)
                    ' A connection that succeeds shows that the server is listening, and Using
                    ' closes the probe client as the loop exits.
                    Exit For
                End Using
            Catch ex As Net.Sockets.SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
    End Function

    ''' <summary>A started board whose licensed features the test itself turns on.</summary>
    Private Shared Function LicensedRun() As BoardRun
        Dim run As New BoardRun()
        SharedCommonClass.LicenseOK = True
        ' LicenseOK is forced True only after start-up, and the private SetMeteorologicalTable is
        ' then called on the running workbook through reflection. 作成 is activated because the
        ' tests right-click its D2.
        GetType(ThisWorkbook).GetMethod("SetMeteorologicalTable", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(かんたんデジタル掲示板.Globals.ThisWorkbook, Nothing)
        run.Excel.Run("sheet 作成")
        Return run
    End Function

    Private Shared Function Items(box As ComboBox) As String()
        ' Cast requires every item to be a String and throws otherwise.
        Return box.Items.Cast(Of String)().ToArray()
    End Function

    <Fact>
    Public Sub RightClickOnTheAreaCellPicksPrefectureAreaAndStationsFromTheNewestForecasts()
        Dim server = Serve()
        Try
            Using run = LicensedRun()
                Dim prefs As String() = Nothing, areas As String() = Nothing, stations As String() = Nothing, weekly As String() = Nothing
                ' The callback fills these while the form is open, so they can be checked after
                ' the right-click returns; the heights show whether the form grows after the
                ' prefecture OK.
                Dim firstPref As String = Nothing, heights(1) As Integer, locked(2) As Boolean, chosen(1) As String
                BoardRun.Answer(Of AreaForm)(
                    Sub(form)
                        prefs = Items(form.PrefText)
                        firstPref = CStr(form.PrefText.SelectedItem)
                        heights(0) = form.Height
                        form.PrefText.SelectedItem = "東京都"
                        form.PrefFormOK.PerformClick()
                        heights(1) = form.Height
                        areas = Items(form.Area1)
                        stations = Items(form.Station1)
                        weekly = Items(form.Station2)
                        ' Index 2 is 伊豆諸島南部, and choosing it must select 八丈島 in both station lists
                        ' and disable the prefecture and station boxes.
                        form.Area1.SelectedIndex = 2
                        locked = {Not form.PrefText.Enabled, Not form.Station1.Enabled, Not form.Station2.Enabled}
                        chosen = {CStr(form.Station1.SelectedItem), CStr(form.Station2.SelectedItem)}
                        form.Area2.Text = "東京都島しょ"
                        form.AreaFormOK.PerformClick()
                    End Sub)
                run.Excel.Run("rclick D2")

                ' The 57 prefecture entries start with 宗谷地方, which is also preselected.
                Assert.Equal(57, prefs.Length)
                Assert.Equal({"宗谷地方", "宗谷地方"}, {prefs(0), firstPref})
                Assert.True(heights(1) > heights(0))
                Assert.Equal({"東京地方", "伊豆諸島北部", "伊豆諸島南部", "小笠原諸島"}, areas)
                Assert.Equal({"東京", "大島", "八丈島", "父島"}, stations)
                Assert.Equal({"東京", "大島", "八丈島", "父島"}, weekly)
                Assert.Equal({True, True, True}, locked)
                Assert.Equal({"八丈島", "八丈島"}, chosen)
                ' D2 holds the prefecture, area, station, weekly station and Area2 text joined by
                ' commas, and the sheet is protected again afterwards.
                Assert.Equal("東京都,伊豆諸島南部,八丈島,八丈島,東京都島しょ", run.Cell("D2"))
                Assert.True(run.Sheet().IsProtected)

                Dim again(1) As String
                BoardRun.Answer(Of AreaForm)(
                    Sub(form)
                        ' Opening again preloads the prefecture and Area2 from D2, and the cancel
                        ' leaves D2 as it was.
                        again = {CStr(form.PrefText.SelectedItem), form.Area2.Text}
                        form.PrefFormCancel.PerformClick()
                    End Sub)
                run.Excel.Run("rclick D2")
                Assert.Equal({"東京都", "東京都島しょ"}, again)
                Assert.Equal("東京都,伊豆諸島南部,八丈島,八丈島,東京都島しょ", run.Cell("D2"))
            End Using
        Finally
            server.Kill()
        End Try
    End Sub

    ''' <summary>Chooses the prefecture, clicks OK and reads the lists, then cancels.</summary>
    Private Shared Function TryPrefecture(run As BoardRun, prefecture As String) As String()()
        Dim lists As String()() = Nothing
        BoardRun.Answer(Of AreaForm)(
            Sub(form)
                form.PrefText.SelectedItem = prefecture
                form.PrefFormOK.PerformClick()
                ' The fourth list holds the Enabled flags of Area1, Station1 and Station2 as
                ' strings; both cancels then close the form without writing D2.
                lists = New String()() {Items(form.Area1), Items(form.Station1), Items(form.Station2),
                                        New String() {form.Area1.Enabled.ToString(), form.Station1.Enabled.ToString(), form.Station2.Enabled.ToString()}}
                form.PrefFormCancel.PerformClick()
                form.AreaFormCancel.PerformClick()
            End Sub)
        run.Excel.Run("rclick D2")
        Return lists
    End Function

    <Fact>
    Public Sub TheAreaPickerFollowsTheTableTheFeedAndTheCell()
        Dim server = Serve()
        Try
            Using run = LicensedRun()
                Dim errflag As Integer
                ' An unknown prefecture, 火星, must set errflag to 1.
                Call New ButtonOfMakeSlideEvent().JmaUrlF(0, "火星", {"", ""}, {""}, {""}, {"", ""}, errflag)
                Assert.Equal(1, errflag)

                Dim lists = TryPrefecture(run, "大東島地方")
                Assert.Equal({"大東島地方"}, lists(0))
                Assert.Equal({"南大東"}, lists(2))
                ' With only one area and one station, all three lists stay disabled.
                Assert.Equal({"False", "False", "False"}, lists(3))

                ' 大阪管区気象台 has no forecasts in the feed.
                TryPrefecture(run, "大阪府")
                Assert.Equal("データを取得できません。" & vbCrLf & "キャンセルボタンをクリックし終了してください。" & vbCrLf, run.Messages())
                Assert.Null(run.Cell("D2"))

                ' A full-width comma, an ideographic comma, a full-width space and a line feed all
                ' still split into fields, giving 東京都 first and 島しょ as the Area2 text.
                run.Sheet().Range("D2").Store("東京都、伊豆諸島南部　八丈島" & vbLf & "八丈島，島しょ")
                Dim preset(1) As String
                BoardRun.Answer(Of AreaForm)(
                    Sub(form)
                        preset = {CStr(form.PrefText.SelectedItem), form.Area2.Text}
                        form.PrefFormCancel.PerformClick()
                    End Sub)
                run.Excel.Run("rclick D2")
                Assert.Equal({"東京都", "島しょ"}, preset)

                server.Kill()
                ' Waiting for the exit makes sure the next fetch fails, which gives the internet
                ' error message.
                server.WaitForExit()
                TryPrefecture(run, "東京都")
                Assert.StartsWith("インターネットからデータを取得できません。", run.Messages())
            End Using
        Finally
            ' The server may already be stopped by the test body, so it is killed only if it is
            ' still running.
            If Not server.HasExited Then server.Kill()
        End Try
    End Sub

    <Fact>
    Public Sub WithoutTheLicenceTheRightClickOpensNothingButStillCancelsTheMenu()
        Using run As New BoardRun()
            run.Excel.Run("sheet 作成")
            Dim opened As Boolean
            BoardRun.Answer(Of AreaForm)(Sub(form)
                                             opened = True
                                             form.PrefFormCancel.PerformClick()
                                         End Sub)
            Dim cancel(1) As Boolean
            ' Raising the event directly exposes each cancel flag: D2 cancels the menu even
            ' without a licence, D3 does not, and the area form never opens.
            run.Excel.Book.Customization.RaiseSheetBeforeRightClick(run.Sheet(), run.Sheet().Range("D2"), cancel(0))
            run.Excel.Book.Customization.RaiseSheetBeforeRightClick(run.Sheet(), run.Sheet().Range("D3"), cancel(1))
            Assert.Equal({True, False}, cancel)
            Assert.False(opened)
        End Using
    End Sub

End Class
