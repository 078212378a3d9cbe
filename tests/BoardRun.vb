' Starts the board in the stand-in Excel, in a folder of its own, as Office.exe does; the licence
' dialog is cancelled and messages are collected in batch mode.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend NotInheritable Class BoardRun
    Implements IDisposable

    Friend ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "board-" & Guid.NewGuid().ToString("N"))
    Friend ReadOnly Excel As ExcelSession
    Friend ReadOnly StartMessages As String
    Private Shared ReadOnly Pending As New List(Of Timer)

    ''' <summary>edit changes the board file before the start; licence answers the licence dialog.</summary>
    Friend Sub New(Optional edit As Func(Of String, String) = Nothing, Optional licence As Action(Of LicenseForm) = Nothing)
        Directory.CreateDirectory(Folder)
        Dim board = File.ReadAllText("Board.xml")
        File.WriteAllText(BookFile, If(edit Is Nothing, board, edit(board)))
        SharedCommonClass.Batch = True
        SharedCommonClass.MsgBatch = ""
        SharedCommonClass.QuitForced = False
        Answer(Of LicenseForm)(If(licence, Sub(form) form.ButtonCancel.PerformClick()))
        Excel = New ExcelSession(BookFile, GetType(ThisWorkbook).Assembly)
        StartMessages = Messages()
    End Sub

    Friend ReadOnly Property BookFile As String
        Get
            Return Path.Combine(Folder, "Board.xml")
        End Get
    End Property

    Friend ReadOnly Property DataFolder As String
        Get
            Return Folder & SharedCommonClass.SubDirData
        End Get
    End Property

    Friend Function Sheet(Optional name As String = Nothing) As NetOffice.ExcelApi.Worksheet
        Return If(name Is Nothing, Excel.Book.ActiveSheet, Excel.Book.Sheets(name))
    End Function

    Friend Function Cell(address As String, Optional sheetName As String = Nothing) As String
        Return CStr(Sheet(sheetName).Range(address).Value)
    End Function

    ''' <summary>The messages so far, cleared for the next step.</summary>
    Friend Function Messages() As String
        Messages = SharedCommonClass.MsgBatch
        SharedCommonClass.MsgBatch = ""
    End Function

    ''' <summary>Answers the next visible form of type T (of that type name, if given) once it shows.</summary>
    Friend Shared Sub Answer(Of T As Form)(action As Action(Of T), Optional typeName As String = Nothing)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim form = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (typeName Is Nothing OrElse f.GetType().Name = typeName))
                If form Is Nothing Then Return
                timer.Dispose()
                Pending.Remove(timer)
                action(form)
            End Sub
        Pending.Add(timer)
        timer.Start()
    End Sub

    Friend Shared Function Controls(Of T As Control)(parent As Control) As IEnumerable(Of T)
        Return parent.Controls.Cast(Of Control)().SelectMany(Function(c) Controls(Of T)(c).Concat(If(TypeOf c Is T, {CType(c, T)}, {})))
    End Function

    ''' <summary>Clicks a button of the each-sheet menu, as a user does.</summary>
    Friend Sub Click(button As String)
        CType(SharedCommonClass.InstMenuEach.Controls(button), Button).PerformClick()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Pending.ForEach(Sub(timer) timer.Dispose())
        Pending.Clear()
        SharedCommonClass.InstMenuEach?.Dispose()
        SharedCommonClass.InstMenuMake?.Dispose()
        SharedCommonClass.Batch = False
        Directory.Delete(Folder, True)
    End Sub
End Class

Friend Module ProcessExtensions
    <Runtime.CompilerServices.Extension>
    Friend Function WaitExitCode(process As Process) As Integer
        process.WaitForExit()
        Return process.ExitCode
    End Function
End Module
