' Lets the user pick a prefecture forecast region and then narrow it to subareas and forecast
' stations read from Japan Meteorological Agency forecast XML. The form opens shrunk to show only
' the prefecture combo. The OK click fetches the URLs and two XML documents through
' ButtonOfMakeSlideEvent and fills the three arrays. It then restores the full size and fills the
' Station2, Station1 and Area1 combos in that order. The two SelectedIndexChanged handlers keep
' the combos in step: Area1 can lock Station1 to its own index, and Station1 can lock Station2 to
' a matching weekly entry.
Imports System.Xml

Friend Class AreaForm

    ''' <summary>
    ''' Designer size of the form, kept so the OK click can restore it after the constructor shrinks
    ''' it.
    ''' </summary>
    Dim FHeight, FWidth As Single
    Dim ArrayArea1() As String
    Dim ArrayStation1() As String
    Dim ArrayStation2() As String
    ''' <summary>
    ''' Upper bounds from UBound, not counts: a single entry gives 0, which is the value the disable
    ''' checks test for.
    ''' </summary>
    Dim Narea1, Nstation1, Nstation2 As Integer

    Friend Sub New()

        ' この呼び出しはデザイナーで必要です。
        InitializeComponent()

        ' InitializeComponent() 呼び出しの後で初期化を追加します。
        DoubleBuffered = True

        'フォーム縮小のため変数に各々の縦横サイズを代入し、作業割り当てを減らす
        FHeight = Me.Height
        FWidth = Me.Width
        '例えば入力画面を1/2にするなら入力時は元の縦230,横320程度にすれば．．．
        Me.Height = CInt(230 * FHeight / 590)
        ' Scales the sides by 230/590 and 320/640, so a 590 by 640 designer form opens at 230 by
        ' 320, rounded by CInt.
        Me.Width = CInt(320 * FWidth / 640)

        PrefFormLabelTop1.Visible = True
        PrefFormLabelTop2.Visible = False
        PrefFormLabel.Visible = False

    End Sub

    Private Sub PrefFormOK_Click(sender As Object, e As EventArgs) Handles PrefFormOK.Click

        Dim UrlT(1) As String '気象台が発表する天気予報のURL（url[0]はデフォルト）
        Dim urlW(1) As String '気象庁が発表する週間天気予報のURL（url[0]はデフォルト）
        Dim UrlT2(0) As String
        Dim UrlW2(0) As String
        Dim XmlT As XmlDocument = Nothing
        Dim XmlW As XmlDocument = Nothing

        Dim Errflag As Integer
        Dim PrefIndex As Integer

        '都道府県予報区が選択されているか
        PrefIndex = PrefText.SelectedIndex
        If PrefIndex = -1 Then
            SharedCommonClass.MessageOut("都道府県名または地方名が間違っています。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Warning)
            Exit Sub
        End If

        '気象庁からXMLをダウンロードしアレイにセット
        Dim bfc As New ButtonOfMakeSlideEvent()
        ' JmaUrlF reports through Errflag: 1 for an unknown prefecture name and -1 when nothing
        ' could be fetched; any other value goes on to loading.
        bfc.JmaUrlF(0, CStr(PrefText.SelectedItem), UrlT, UrlT2, UrlW2, urlW, Errflag)
        If Errflag = 1 Then
            SharedCommonClass.MessageOut("都道府県名または地方名が間違っています。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Warning)
            Exit Sub
        End If
        If Errflag = -1 Then
            SharedCommonClass.MessageOut("インターネットからデータを取得できません。" & vbCrLf & "キャンセルボタンをクリックし終了してください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Warning)
            Exit Sub
        End If
        bfc.XmlLoad(UrlT(0), XmlT, SharedCommonClass.XmlNamSpcT)
        bfc.XmlLoad(urlW(0), XmlW, SharedCommonClass.XmlNamSpcW)
        '天気予報を読み込めなかったときはメッセージ
        If XmlT Is Nothing Or XmlW Is Nothing Then
            SharedCommonClass.MessageOut("データを取得できません。" & vbCrLf & "キャンセルボタンをクリックし終了してください。", MessageBoxButtons.OK, "Confirm", MessageBoxIcon.Warning)
            Exit Sub
        End If

        'XMLの中身をアレイ変数にセット
        bfc.WeatherArray(XmlT, XmlW, ArrayArea1, ArrayStation1, ArrayStation2)

        '都道府県選択コンボボックスを消す・使用不可
        PrefText.Enabled = False

        'ここまででPrefText.SelectedItem がこの地域の府県予報区である・・
        '二次細分区域までの区域選択を行った（あるいは必要なかった）のでフォームを元に
        Me.Height = CInt(FHeight)
        Me.Width = CInt(FWidth)
        PrefFormLabelTop1.Visible = False
        PrefFormLabelTop2.Visible = True
        PrefFormOK.Visible = False
        PrefFormCancel.Visible = False
        PrefFormLabel.Visible = True

        'ここから天気予報地点コンボボックスを埋める
        Nstation2 = UBound(ArrayStation2)
        Station2.DropDownStyle = ComboBoxStyle.DropDownList
        Station2.Items.Clear()
        For i As Integer = 0 To Nstation2
            Station2.Items.Add(ArrayStation2(i))
        Next
        ' Each array needs at least one entry, since SelectedIndex = 0 on an empty list throws.
        Station2.SelectedIndex = 0
        If Nstation2 = 0 Then
            Station2.Enabled = False
        Else
            Station2.Enabled = True
        End If

        'ここから一次細分区域・気温予報地点コンボボックスを埋める
        Nstation1 = UBound(ArrayStation1)
        Station1.DropDownStyle = ComboBoxStyle.DropDownList
        Station1.Items.Clear()
        For i As Integer = 0 To Nstation1
            Station1.Items.Add(ArrayStation1(i))
        Next
        Station1.SelectedIndex = 0
        If Nstation1 = 0 Or Nstation1 = Narea1 Then
            Station1.Enabled = False
        Else
            Station1.Enabled = True
        End If

        'ここからArea1に一次細分区域を設定
        Narea1 = UBound(ArrayArea1)
        Area1.DropDownStyle = ComboBoxStyle.DropDownList
        Area1.Items.Clear()
        For i As Integer = 0 To Narea1
            Area1.Items.Add(ArrayArea1(i))
        Next
        Area1.SelectedIndex = 0
        If Narea1 = 0 Then
            Area1.Enabled = False
        Else
            Area1.Enabled = True
        End If

        bfc = Nothing

    End Sub

    ''' <summary>
    ''' Only reachable before the prefecture is confirmed, as the OK click hides this button.
    ''' </summary>
    Private Sub PrefFormCancel_Click(sender As Object, e As EventArgs) Handles PrefFormCancel.Click

        SharedFormArrangementClass.HideFormWithoutFlicker(Me)

    End Sub

    Private Sub Area1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Area1.SelectedIndexChanged

        Dim K As Integer

        'この地域に区域命名区分がない場合「一次細分区域」「気温予報地点」を使用不可
        K = Area1.SelectedIndex
        Station1.Enabled = True
        ' Equal bounds mean areas and stations pair one to one, so Station1 follows the area's
        ' index; that change runs Station1_SelectedIndexChanged and updates Station2 in turn.
        If Narea1 = Nstation1 Then
            Station1.Enabled = False
            Station1.SelectedIndex = K
        End If

    End Sub

    Private Sub Station1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles Station1.SelectedIndexChanged

        Dim I, K As Integer

        '「一次細分区域」「気温予報地点」のどちらか選択変更されたら「週間天気予報地点」コンボボックスを制御
        K = Station1.SelectedIndex
        ' Items.Clear leaves the index at -1 and can raise this event, and then there is nothing
        ' to match.
        If K < 0 Then Exit Sub
        Station2.Enabled = True
        ' Looks for the weekly entry whose text equals the chosen station; with one weekly entry
        ' (Nstation2 = 0) the first pass locks index 0. With no match Station2 stays enabled on
        ' its current choice.
        For I = 0 To Nstation2
            If Nstation2 = 0 Or (CStr(Station1.SelectedItem) = ArrayStation2(I)) Then
                Station2.Enabled = False
                Station2.SelectedIndex = I
                Exit For
            End If
        Next

    End Sub

    Private Sub AreaFormOK_Click(sender As Object, e As EventArgs) Handles AreaFormOK.Click

        ' Same call as AreaFormCancel; the combos keep their selections either way.
        SharedFormArrangementClass.HideFormWithoutFlicker(Me)

    End Sub

    Private Sub AreaFormCancel_Click(sender As Object, e As EventArgs) Handles AreaFormCancel.Click

        SharedFormArrangementClass.HideFormWithoutFlicker(Me)

    End Sub

End Class
