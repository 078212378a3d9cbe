<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class AreaForm
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナーで必要です。
    'Windows フォーム デザイナーを使用して変更できます。  
    'コード エディターを使って変更しないでください。
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        GroupBox1 = New GroupBox()
        PrefFormLabelTop1 = New Label()
        PrefFormLabel = New Label()
        PrefFormCancel = New Button()
        PrefFormOK = New Button()
        PrefText = New ComboBox()
        PrefFormLabelTop2 = New Label()
        GroupBox2 = New GroupBox()
        Station2 = New ComboBox()
        Label4 = New Label()
        Label3 = New Label()
        GroupBox3 = New GroupBox()
        Station1 = New ComboBox()
        Area1 = New ComboBox()
        Label7 = New Label()
        Label6 = New Label()
        Label5 = New Label()
        GroupBox4 = New GroupBox()
        Area2 = New TextBox()
        Label9 = New Label()
        Label8 = New Label()
        AreaFormOK = New Button()
        AreaFormCancel = New Button()
        GroupBox1.SuspendLayout()
        GroupBox2.SuspendLayout()
        GroupBox3.SuspendLayout()
        GroupBox4.SuspendLayout()
        SuspendLayout()
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(PrefFormLabelTop1)
        GroupBox1.Controls.Add(PrefFormLabel)
        GroupBox1.Controls.Add(PrefFormCancel)
        GroupBox1.Controls.Add(PrefFormOK)
        GroupBox1.Controls.Add(PrefText)
        GroupBox1.Controls.Add(PrefFormLabelTop2)
        GroupBox1.Location = New Point(10, 10)
        GroupBox1.Margin = New Padding(4, 6, 4, 6)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Padding = New Padding(0)
        GroupBox1.Size = New Size(290, 246)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Text = "府県予報区"
        ' 
        ' PrefFormLabelTop1
        ' 
        PrefFormLabelTop1.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        PrefFormLabelTop1.Location = New Point(7, 28)
        PrefFormLabelTop1.Margin = New Padding(0)
        PrefFormLabelTop1.Name = "PrefFormLabelTop1"
        PrefFormLabelTop1.Size = New Size(274, 62)
        PrefFormLabelTop1.TabIndex = 5
        PrefFormLabelTop1.Text = "「府県予報区」を下記から選択し、OKをクリックしてください。他のデータを含め、変更しない場合はキャンセルをクリックしてください。"
        ' 
        ' PrefFormLabel
        ' 
        PrefFormLabel.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        PrefFormLabel.Location = New Point(7, 177)
        PrefFormLabel.Margin = New Padding(0)
        PrefFormLabel.Name = "PrefFormLabel"
        PrefFormLabel.Size = New Size(274, 62)
        PrefFormLabel.TabIndex = 4
        PrefFormLabel.Text = "「天気予報発表区域」、「週間天気予報地点」および「気象警報・注意報発表区域」の順に設定してください。"
        ' 
        ' PrefFormCancel
        ' 
        PrefFormCancel.BackColor = Color.PapayaWhip
        PrefFormCancel.BackgroundImageLayout = ImageLayout.None
        PrefFormCancel.DialogResult = DialogResult.Cancel
        PrefFormCancel.FlatStyle = FlatStyle.Flat
        PrefFormCancel.Font = New Font("Yu Gothic UI", 12F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        PrefFormCancel.Location = New Point(199, 135)
        PrefFormCancel.Margin = New Padding(0)
        PrefFormCancel.Name = "PrefFormCancel"
        PrefFormCancel.Size = New Size(82, 31)
        PrefFormCancel.TabIndex = 3
        PrefFormCancel.Text = "キャンセル"
        PrefFormCancel.UseVisualStyleBackColor = False
        ' 
        ' PrefFormOK
        ' 
        PrefFormOK.BackColor = Color.PapayaWhip
        PrefFormOK.BackgroundImageLayout = ImageLayout.None
        PrefFormOK.FlatStyle = FlatStyle.Flat
        PrefFormOK.Font = New Font("Yu Gothic UI", 12F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        PrefFormOK.Location = New Point(105, 135)
        PrefFormOK.Margin = New Padding(0)
        PrefFormOK.Name = "PrefFormOK"
        PrefFormOK.Size = New Size(82, 31)
        PrefFormOK.TabIndex = 2
        PrefFormOK.Text = "OK"
        PrefFormOK.UseVisualStyleBackColor = False
        ' 
        ' PrefText
        ' 
        PrefText.FlatStyle = FlatStyle.Flat
        PrefText.FormattingEnabled = True
        PrefText.Location = New Point(42, 97)
        PrefText.Margin = New Padding(0)
        PrefText.Name = "PrefText"
        PrefText.Size = New Size(240, 29)
        PrefText.TabIndex = 1
        ' 
        ' PrefFormLabelTop2
        ' 
        PrefFormLabelTop2.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        PrefFormLabelTop2.Location = New Point(7, 28)
        PrefFormLabelTop2.Name = "PrefFormLabelTop2"
        PrefFormLabelTop2.Size = New Size(274, 62)
        PrefFormLabelTop2.TabIndex = 0
        PrefFormLabelTop2.Text = "府県予報区は下記です。"
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(Station2)
        GroupBox2.Controls.Add(Label4)
        GroupBox2.Controls.Add(Label3)
        GroupBox2.Location = New Point(10, 264)
        GroupBox2.Margin = New Padding(0)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Padding = New Padding(4, 6, 4, 6)
        GroupBox2.Size = New Size(290, 228)
        GroupBox2.TabIndex = 1
        GroupBox2.TabStop = False
        GroupBox2.Text = "週間天気予報地点"
        ' 
        ' Station2
        ' 
        Station2.FlatStyle = FlatStyle.Flat
        Station2.FormattingEnabled = True
        Station2.Location = New Point(142, 151)
        Station2.Margin = New Padding(0)
        Station2.Name = "Station2"
        Station2.Size = New Size(140, 29)
        Station2.TabIndex = 2
        ' 
        ' Label4
        ' 
        Label4.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label4.Location = New Point(15, 145)
        Label4.Margin = New Padding(0)
        Label4.Name = "Label4"
        Label4.Size = New Size(118, 44)
        Label4.TabIndex = 1
        Label4.Text = "週間天気予報の気温予報地点"
        ' 
        ' Label3
        ' 
        Label3.CausesValidation = False
        Label3.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label3.Location = New Point(7, 28)
        Label3.Margin = New Padding(0)
        Label3.Name = "Label3"
        Label3.Size = New Size(274, 85)
        Label3.TabIndex = 0
        Label3.Text = "右上の「気温予報地点」に週間天気予報の気温データが設定されない場合があります。" & vbCrLf & "そのとき「気温予報地点」に近いと思われる地点を下記で選択してください。"
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(Station1)
        GroupBox3.Controls.Add(Area1)
        GroupBox3.Controls.Add(Label7)
        GroupBox3.Controls.Add(Label6)
        GroupBox3.Controls.Add(Label5)
        GroupBox3.Location = New Point(320, 10)
        GroupBox3.Margin = New Padding(0)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Padding = New Padding(4, 6, 4, 6)
        GroupBox3.Size = New Size(290, 246)
        GroupBox3.TabIndex = 2
        GroupBox3.TabStop = False
        GroupBox3.Text = "天気予報発表区域"
        ' 
        ' Station1
        ' 
        Station1.FlatStyle = FlatStyle.Flat
        Station1.FormattingEnabled = True
        Station1.Location = New Point(141, 190)
        Station1.Margin = New Padding(0)
        Station1.Name = "Station1"
        Station1.Size = New Size(140, 29)
        Station1.TabIndex = 4
        ' 
        ' Area1
        ' 
        Area1.FlatStyle = FlatStyle.Flat
        Area1.FormattingEnabled = True
        Area1.ImeMode = ImeMode.NoControl
        Area1.Location = New Point(141, 155)
        Area1.Margin = New Padding(0)
        Area1.Name = "Area1"
        Area1.Size = New Size(140, 29)
        Area1.TabIndex = 3
        ' 
        ' Label7
        ' 
        Label7.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label7.Location = New Point(15, 196)
        Label7.Margin = New Padding(0)
        Label7.Name = "Label7"
        Label7.Size = New Size(110, 20)
        Label7.TabIndex = 2
        Label7.Text = "気温予報地点"
        ' 
        ' Label6
        ' 
        Label6.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label6.Location = New Point(15, 160)
        Label6.Margin = New Padding(0)
        Label6.Name = "Label6"
        Label6.Size = New Size(110, 20)
        Label6.TabIndex = 1
        Label6.Text = "一次細分区域"
        ' 
        ' Label5
        ' 
        Label5.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label5.Location = New Point(7, 28)
        Label5.Margin = New Padding(0)
        Label5.Name = "Label5"
        Label5.Size = New Size(274, 124)
        Label5.TabIndex = 0
        Label5.Text = "「府県予報区」をいくつかに分け表示された" & vbCrLf & "「一次細分区域」を選択してください。" & vbCrLf & "次にその区域内の「気温予報地点」を選択してください。" & vbCrLf & "なお、地点がひとつだけの場合は自動的に選択されます。"
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(Area2)
        GroupBox4.Controls.Add(Label9)
        GroupBox4.Controls.Add(Label8)
        GroupBox4.Location = New Point(320, 264)
        GroupBox4.Margin = New Padding(0)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Padding = New Padding(4, 6, 4, 6)
        GroupBox4.Size = New Size(290, 228)
        GroupBox4.TabIndex = 3
        GroupBox4.TabStop = False
        GroupBox4.Text = "気象警報・注意報発表区域"
        ' 
        ' Area2
        ' 
        Area2.BorderStyle = BorderStyle.FixedSingle
        Area2.ImeMode = ImeMode.[On]
        Area2.Location = New Point(141, 183)
        Area2.Margin = New Padding(0)
        Area2.Name = "Area2"
        Area2.Size = New Size(140, 29)
        Area2.TabIndex = 2
        ' 
        ' Label9
        ' 
        Label9.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label9.Location = New Point(15, 176)
        Label9.Margin = New Padding(0)
        Label9.Name = "Label9"
        Label9.Size = New Size(110, 44)
        Label9.TabIndex = 1
        Label9.Text = "気象警報・注意報発表区域"
        ' 
        ' Label8
        ' 
        Label8.Font = New Font("Yu Gothic UI", 11F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Label8.Location = New Point(7, 28)
        Label8.Margin = New Padding(0)
        Label8.Name = "Label8"
        Label8.Size = New Size(274, 144)
        Label8.TabIndex = 0
        Label8.Text = "下記テキストボックスで指定した区域に気象警報や注意報の発表がある場合、テロップを表示します。" & vbCrLf & "市町村（東京特別区は区）を原則とした二次細分区域を入力してください。" & vbCrLf & "ブランクま" &
    "たは該当する区域がない場合は一次細分区域の警報・注意報を表示します。"
        ' 
        ' AreaFormOK
        ' 
        AreaFormOK.BackColor = Color.PapayaWhip
        AreaFormOK.DialogResult = DialogResult.OK
        AreaFormOK.FlatStyle = FlatStyle.Flat
        AreaFormOK.Location = New Point(423, 507)
        AreaFormOK.Margin = New Padding(0)
        AreaFormOK.Name = "AreaFormOK"
        AreaFormOK.Size = New Size(82, 31)
        AreaFormOK.TabIndex = 4
        AreaFormOK.Text = "OK"
        AreaFormOK.UseVisualStyleBackColor = False
        ' 
        ' AreaFormCancel
        ' 
        AreaFormCancel.BackColor = Color.PapayaWhip
        AreaFormCancel.DialogResult = DialogResult.Cancel
        AreaFormCancel.FlatStyle = FlatStyle.Flat
        AreaFormCancel.Location = New Point(528, 507)
        AreaFormCancel.Margin = New Padding(0)
        AreaFormCancel.Name = "AreaFormCancel"
        AreaFormCancel.Size = New Size(82, 31)
        AreaFormCancel.TabIndex = 5
        AreaFormCancel.Text = "キャンセル"
        AreaFormCancel.UseVisualStyleBackColor = False
        ' 
        ' AreaForm
        ' 
        AutoScaleDimensions = New SizeF(9F, 21F)
        AutoScaleMode = AutoScaleMode.Font
        BackColor = Color.Ivory
        BackgroundImageLayout = ImageLayout.None
        ClientSize = New Size(624, 551)
        Controls.Add(AreaFormCancel)
        Controls.Add(AreaFormOK)
        Controls.Add(GroupBox4)
        Controls.Add(GroupBox3)
        Controls.Add(GroupBox2)
        Controls.Add(GroupBox1)
        Font = New Font("Yu Gothic UI", 12F, FontStyle.Regular, GraphicsUnit.Point, CByte(128))
        Margin = New Padding(4, 6, 4, 6)
        MaximizeBox = False
        MinimizeBox = False
        Name = "AreaForm"
        ShowIcon = False
        Text = "天気予報区域・地点"
        GroupBox1.ResumeLayout(False)
        GroupBox2.ResumeLayout(False)
        GroupBox3.ResumeLayout(False)
        GroupBox4.ResumeLayout(False)
        GroupBox4.PerformLayout()
        ResumeLayout(False)
    End Sub

    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents PrefFormLabel As Label
    Friend WithEvents PrefFormCancel As Button
    Friend WithEvents PrefFormOK As Button
    Friend WithEvents PrefText As ComboBox
    Friend WithEvents PrefFormLabelTop2 As Label
    Friend WithEvents GroupBox2 As GroupBox
    Friend WithEvents Station2 As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents GroupBox3 As GroupBox
    Friend WithEvents Station1 As ComboBox
    Friend WithEvents Area1 As ComboBox
    Friend WithEvents Label7 As Label
    Friend WithEvents Label6 As Label
    Friend WithEvents Label5 As Label
    Friend WithEvents GroupBox4 As GroupBox
    Friend WithEvents Area2 As TextBox
    Friend WithEvents Label9 As Label
    Friend WithEvents Label8 As Label
    Friend WithEvents AreaFormOK As Button
    Friend WithEvents AreaFormCancel As Button
    Friend WithEvents PrefFormLabelTop1 As Label
End Class
