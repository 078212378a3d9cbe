<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MenuOfEachSheetForm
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Button1 = New Button()
        Button2 = New Button()
        FileButton = New Button()
        SuspendLayout()
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(8, 8)
        Button1.Name = "Button1"
        Button1.Size = New Size(110, 31)
        Button1.TabIndex = 0
        Button1.Text = "セル結合"
        ' 
        ' Button2
        ' 
        Button2.Location = New Point(8, 45)
        Button2.Name = "Button2"
        Button2.Size = New Size(110, 31)
        Button2.TabIndex = 1
        Button2.Text = "結合解除"
        ' 
        ' FileButton
        ' 
        FileButton.Location = New Point(8, 82)
        FileButton.Name = "FileButton"
        FileButton.Size = New Size(110, 31)
        FileButton.TabIndex = 2
        FileButton.Text = "ファイル添付"
        ' 
        ' MenuOfEachSheetForm
        ' 
        ClientSize = New Size(126, 140)
        Controls.Add(Button1)
        Controls.Add(Button2)
        Controls.Add(FileButton)
        ControlBox = False
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Name = "MenuOfEachSheetForm"
        ShowInTaskbar = False
        Text = "メニュー"
        TopMost = True
        ResumeLayout(False)
    End Sub

    Friend WithEvents Button1 As Button
    Friend WithEvents Button2 As Button
    Friend WithEvents FileButton As Button
End Class
