''' <summary>
''' The host items of the customization, as VSTO generates them: set by ThisWorkbook's constructor
''' and Initialize.
''' </summary>
Friend NotInheritable Class Globals
    Friend Shared Property ThisWorkbook As ThisWorkbook
    Friend Shared Property Factory As Global.Microsoft.Office.Tools.Excel.Factory
End Class
