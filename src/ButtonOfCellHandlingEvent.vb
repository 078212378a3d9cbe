' Merges or unmerges the selected cells on the active worksheet when a Windows Forms button is
' clicked, choosing the action from a number taken from the button's name. Sheets named by
' ShtUsage, ShtMake, ShtWeather or ShtWeekly are ignored. The selection's first and last cells
' must both lie inside DispRange. The sheet is unprotected around the change and protected again
' afterwards.
Imports NetOffice.ExcelApi
Imports NetOffice.ExcelApi.Enums

Friend Class ButtonOfCellHandlingEvent
    Private WithEvents MenuButton As Windows.Forms.Button
    Private myCtrl As Windows.Forms.Control
    ''' <summary>
    ''' The same control fills both fields: MenuButton, being WithEvents, wires up the Click
    ''' handler, and IX reads the name from myCtrl, so this must be set before any click.
    ''' </summary>
    Friend WriteOnly Property Control As Windows.Forms.Control
        Set(value As Windows.Forms.Control)
            MenuButton = value
            myCtrl = value
        End Set
    End Property

    ''' <summary>
    ''' Removes every "Button" from the control name and parses the rest, e.g. "Button2" gives 2,
    ''' while "Button" or a non-numeric remainder gives 0.
    ''' </summary>
    Friend ReadOnly Property IX As Integer
        Get
            Dim strNumber As String
            strNumber = myCtrl.Name
            strNumber = Replace(strNumber, "Button", "")
            IX = 0
            If strNumber = "" Then Exit Property
            If IsNumeric(strNumber) Then IX = CInt(strNumber)
        End Get
    End Property

    Private Sub MenuButton_Click(sender As Object, e As EventArgs) Handles MenuButton.Click
        ' When CheckIfCellEdited returns True the click does nothing.
        If CheckIfCellEdited() Then Exit Sub

        ' Any index other than 1 or 2 falls through with no action.
        Select Case IX
            Case 1
                Call MergeCells()
            Case 2
                Call UnmergeCells()
        End Select
    End Sub

    ' 選択したセルを結合する
    Private Sub MergeCells()
        Dim myWs As Worksheet
        Dim wsName As String
        Dim myEdited As Range, myRange As Range

        myWs = MyBook.ActiveSheet
        wsName = myWs.Name
        If wsName = ShtUsage Or wsName = ShtMake Or wsName = ShtWeather Or wsName = ShtWeekly Then
            myWs.Dispose()
            Exit Sub
        End If

        ' Selection can be something other than a Range, so the type name is checked before
        ' assigning it.
        If TypeName(MyApp.Selection) <> "Range" Then
            MessageOut("セルを選択してからボタンをクリックしてください。", Windows.Forms.MessageBoxButtons.OK, "Confirm", Windows.Forms.MessageBoxIcon.Exclamation)
            myWs.Dispose()
            Exit Sub
        End If
        myEdited = MyApp.Selection

        UnprotectSheet(wsName, "")
        myRange = myWs.Range(DispRange)
        ' Only the first and last cells of the selection are tested against DispRange; Intersect
        ' returns Nothing when a cell lies outside it.
        If MyApp.Intersect(myEdited(1), myRange) IsNot Nothing Then
            If MyApp.Intersect(myEdited(myEdited.Count), myRange) IsNot Nothing Then
                ' Merges the rectangle bounded by the first and last selected cells.
                myWs.Range(myEdited(1), myEdited(myEdited.Count)).Merge()
            Else
                ' 領域がRangeをはみ出している場合
                MessageOut("選択領域が画面領域をはみ出しています。", Windows.Forms.MessageBoxButtons.OK, "Confirm", Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        Else
            ' 選択した範囲がRangeの範囲外
            MessageOut("選択領域が画面領域をはみ出しています。", Windows.Forms.MessageBoxButtons.OK, "Confirm", Windows.Forms.MessageBoxIcon.Exclamation)
        End If

        ' Reached on every path after the unprotect, including the message paths, so the sheet
        ' ends up protected again.
        ProtectSheet(wsName)
        myRange.Dispose()
        myEdited.Dispose()
        myWs.Dispose()
    End Sub

    ' 選択したセルを解除する
    Private Sub UnmergeCells()
        Dim myWs As Worksheet
        Dim wsName As String
        Dim myEdited As Range, myRange As Range

        myWs = MyBook.ActiveSheet
        wsName = myWs.Name
        If wsName = ShtUsage Or wsName = ShtMake Or wsName = ShtWeather Or wsName = ShtWeekly Then
            myWs.Dispose()
            Exit Sub
        End If

        If TypeName(MyApp.Selection) <> "Range" Then
            MessageOut("セルを選択してからボタンをクリックしてください。", Windows.Forms.MessageBoxButtons.OK, "Confirm", Windows.Forms.MessageBoxIcon.Exclamation)
            myWs.Dispose()
            Exit Sub
        End If
        myEdited = MyApp.Selection

        UnprotectSheet(wsName, "")
        myRange = myWs.Range(DispRange)
        If MyApp.Intersect(myEdited(1), myRange) IsNot Nothing Then
            If MyApp.Intersect(myEdited(myEdited.Count), myRange) IsNot Nothing Then
                ' Unlike the merge, this acts on the whole selection rather than on the rectangle
                ' spanned by its first and last cells.
                myEdited.UnMerge()
            Else
                ' 領域がRangeをはみ出している場合
                MessageOut("選択領域は画面外です。", Windows.Forms.MessageBoxButtons.OK, "Confirm", Windows.Forms.MessageBoxIcon.Exclamation)
            End If
        Else
            ' 選択した範囲がRangeの範囲外
            MessageOut("選択領域は画面外です。", Windows.Forms.MessageBoxButtons.OK, "Confirm", Windows.Forms.MessageBoxIcon.Exclamation)
        End If

        ProtectSheet(wsName)
        myRange.Dispose()
        myEdited.Dispose()
        myWs.Dispose()
    End Sub
End Class
