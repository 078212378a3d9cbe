' Stand-in for the Office primary interop assemblies: the Excel types are interfaces, as in the real
' assembly, implemented by the NetOffice stand-in classes; Word and PowerPoint are plain classes,
' since there is no COM here.
Namespace Microsoft.Office.Interop.Excel
    Public Interface Application
        Sub Quit()
    End Interface

    Public Interface Worksheet
        Property Name As String
        Sub Delete()
    End Interface

    Public Interface Range
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
    End Interface
End Namespace

Namespace Microsoft.Office.Interop.Word
    Public Class Application
    End Class
End Namespace

Namespace Microsoft.Office.Interop.PowerPoint
    Public Class Application
    End Class
End Namespace
