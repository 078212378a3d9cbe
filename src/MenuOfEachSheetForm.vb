Friend Class MenuOfEachSheetForm

    ''' <summary>
    ''' Hands each button to its handler; the handlers are kept in ButtonEventCollection so they
    ''' live as long as the menu.
    ''' </summary>
    Friend Sub New()
        InitializeComponent()

        For Each cellButton As Button In {Button1, Button2}
            Dim cellEvent As New ButtonOfCellHandlingEvent With {.Control = cellButton}
            SharedCommonClass.ButtonEventCollection.Add(cellEvent)
        Next
        Dim fileEvent As New ButtonOfFileHandlingEvent With {.Control = FileButton}
        SharedCommonClass.ButtonEventCollection.Add(fileEvent)
    End Sub

End Class
