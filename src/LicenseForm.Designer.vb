<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class LicenseForm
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
        Label1 = New Label()
        TextBox1 = New TextBox()
        ButtonOK = New Button()
        ButtonCancel = New Button()
        SuspendLayout()
        ' 
        ' Label1
        ' 
        Label1.Location = New Point(12, 12)
        Label1.Name = "Label1"
        Label1.Size = New Size(360, 24)
        Label1.TabIndex = 0
        ' 
        ' TextBox1
        ' 
        TextBox1.Location = New Point(12, 42)
        TextBox1.Name = "TextBox1"
        TextBox1.Size = New Size(360, 27)
        TextBox1.TabIndex = 1
        ' 
        ' ButtonOK
        ' 
        ButtonOK.DialogResult = DialogResult.OK
        ButtonOK.Location = New Point(196, 80)
        ButtonOK.Name = "ButtonOK"
        ButtonOK.Size = New Size(82, 31)
        ButtonOK.TabIndex = 2
        ButtonOK.Text = "OK"
        ' 
        ' ButtonCancel
        ' 
        ButtonCancel.DialogResult = DialogResult.Cancel
        ButtonCancel.Location = New Point(290, 80)
        ButtonCancel.Name = "ButtonCancel"
        ButtonCancel.Size = New Size(82, 31)
        ButtonCancel.TabIndex = 3
        ButtonCancel.Text = "キャンセル"
        ' 
        ' LicenseForm
        ' 
        AcceptButton = ButtonOK
        CancelButton = ButtonCancel
        ClientSize = New Size(384, 123)
        Controls.Add(Label1)
        Controls.Add(TextBox1)
        Controls.Add(ButtonOK)
        Controls.Add(ButtonCancel)
        FormBorderStyle = FormBorderStyle.FixedDialog
        MaximizeBox = False
        MinimizeBox = False
        Name = "LicenseForm"
        Text = "ライセンス"
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents Label1 As Label
    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents ButtonOK As Button
    Friend WithEvents ButtonCancel As Button
End Class
