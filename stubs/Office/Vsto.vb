' Stand-in for the VSTO runtime (Microsoft.Office.Tools, Microsoft.VisualStudio.Tools.Applications):
' the document-level customization's base class, its factory and its actions pane. The workbook
' events are raised by the Excel stand-in through the Raise* members.
Imports XlApp = Microsoft.Office.Interop.Excel

Namespace Microsoft.VisualStudio.Tools.Applications.Runtime
    <AttributeUsage(AttributeTargets.Class)>
    Public NotInheritable Class StartupObjectAttribute
        Inherits Attribute

        Public Sub New(index As Integer)
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools
    Public Class ActionsPane
        Inherits UserControl

        Public Sub BeginInit()
        End Sub

        Public Sub EndInit()
        End Sub
    End Class
End Namespace

Namespace Microsoft.Office.Tools.Excel
    Public Class Factory
        Friend ReadOnly Book As NetOffice.ExcelApi.Workbook

        Friend Sub New(book As NetOffice.ExcelApi.Workbook)
            Me.Book = book
        End Sub

        Public Function CreateActionsPane(primaryCookie As Object, container As Object, controlName As String, identifier As String, host As Object) As ActionsPane
            Return New ActionsPane
        End Function
    End Class

    Public MustInherit Class WorkbookBase
        Private ReadOnly Book As NetOffice.ExcelApi.Workbook

        Public Event Startup As EventHandler
        Public Event SheetActivate(Sh As Object)
        Public Event SheetDeactivate(Sh As Object)
        Public Event SheetChange(Sh As Object, Target As XlApp.Range)
        Public Event SheetBeforeDoubleClick(Sh As Object, Target As XlApp.Range, ByRef Cancel As Boolean)
        Public Event SheetBeforeRightClick(Sh As Object, Target As XlApp.Range, ByRef Cancel As Boolean)
        Public Event NewSheet(Sh As Object)
        Public Event SheetBeforeDelete(Sh As Object)
        Public Event BeforeClose(ByRef Cancel As Boolean)

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            Book = factory.Book
            Book.Customization = Me
        End Sub

        Public ReadOnly Property Application As XlApp.Application
            Get
                Return Book.App
            End Get
        End Property

        Public Property Saved As Boolean
            Get
                Return Book.Saved
            End Get
            Set(value As Boolean)
                Book.Saved = value
            End Set
        End Property

        ''' <summary>No cached data is kept by the stand-in.</summary>
        Protected ReadOnly Property DataHost As Object
            Get
                Return Nothing
            End Get
        End Property

        Protected Function GetHostItem(Of T)(type As Type, identifier As String) As T
            ' Whatever T, type and identifier are asked for, this stub returns the Excel
            ' application object cast to T, whereas VSTO's GetHostItem returns the host item named
            ' by the identifier, such as the workbook for ThisWorkbook.
            Return CType(CObj(Book.App), T)
        End Function

        Protected Sub BeginInit()
        End Sub

        Protected Sub EndInit()
        End Sub

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub InitializeDataBindings()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
        End Sub

        ''' <summary>What the VSTO runtime does once the document is open.</summary>
        Friend Sub Start()
            Initialize()
            InitializeDataBindings()
            FinishInitialization()
        End Sub

        Friend Sub Shutdown()
            OnShutdown()
        End Sub

        Friend Sub RaiseSheetActivate(sh As Object)
            RaiseEvent SheetActivate(sh)
        End Sub

        Friend Sub RaiseSheetDeactivate(sh As Object)
            RaiseEvent SheetDeactivate(sh)
        End Sub

        Friend Sub RaiseSheetChange(sh As Object, target As XlApp.Range)
            RaiseEvent SheetChange(sh, target)
        End Sub

        Friend Sub RaiseSheetBeforeDoubleClick(sh As Object, target As XlApp.Range, ByRef cancel As Boolean)
            RaiseEvent SheetBeforeDoubleClick(sh, target, cancel)
        End Sub

        Friend Sub RaiseSheetBeforeRightClick(sh As Object, target As XlApp.Range, ByRef cancel As Boolean)
            RaiseEvent SheetBeforeRightClick(sh, target, cancel)
        End Sub

        Friend Sub RaiseNewSheet(sh As Object)
            RaiseEvent NewSheet(sh)
        End Sub

        Friend Sub RaiseSheetBeforeDelete(sh As Object)
            RaiseEvent SheetBeforeDelete(sh)
        End Sub

        Friend Sub RaiseBeforeClose(ByRef cancel As Boolean)
            RaiseEvent BeforeClose(cancel)
        End Sub
    End Class
End Namespace
