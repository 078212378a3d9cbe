Partial Public NotInheritable Class ThisWorkbook

    Public Sub New(ByVal factory As Global.Microsoft.Office.Tools.Excel.Factory, ByVal serviceProvider As Global.System.IServiceProvider)
        MyBase.New(factory, serviceProvider, "ThisWorkbook", "ThisWorkbook")
        Globals.Factory = factory
    End Sub

    ''' <summary>
    ''' Connects to Excel and this workbook, checks the fixed sheets and the licence, loads the
    ''' weather tables and the sheet list, and shows the menus. A missing fixed sheet ends the
    ''' session unsaved, as deleting one does.
    ''' </summary>
    Private Sub ThisWorkbook_Startup(sender As Object, e As EventArgs) Handles Me.Startup
        SharedCommonClass.MyApp = New NetOffice.ExcelApi.Application(Nothing, Me.ThisApplication)
        SharedCommonClass.MyBook = SharedCommonClass.MyApp.ActiveWorkbook

        Dim shtCollection As New Collection
        If SetSheetNameCollection(shtCollection) > 0 Then
            SharedCommonClass.MessageOut("本システムの削除禁止シートがないため終了します。",
                                         Windows.Forms.MessageBoxButtons.OK, "Error", MessageBoxIcon.Exclamation)
            AbortByDelete = True
            SharedCommonClass.QuitForced = True
            SharedCommonClass.MyApp = Nothing
            Application.Quit()
            Exit Sub
        End If

        CheckLicense()
        SetMeteorologicalTable()
        AddSheetNameCollection(shtCollection)
        SharedCommonClass.SheetNameCollection = shtCollection
        SharedCommonClass.SetSheetNameTable(SharedCommonClass.SheetNameCollection)
        ShowMakeMenuForm()
    End Sub

End Class
