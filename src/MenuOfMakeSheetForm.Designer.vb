<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MenuOfMakeSheetForm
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
        SuspendLayout()
        ' 
        ' MenuOfMakeSheetForm
        ' 
        ClientSize = New Size(200, 60)
        ControlBox = False
        FormBorderStyle = FormBorderStyle.FixedToolWindow
        Name = "MenuOfMakeSheetForm"
        ShowInTaskbar = False
        Text = "作成メニュー"
        TopMost = True
        ResumeLayout(False)
    End Sub
End Class
