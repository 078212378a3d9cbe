Friend Module SharedFormArrangementClass

    ''' <summary>
    ''' Hides the form fully transparent, so it does not flash while it is taken down.
    ''' </summary>
    Friend Sub HideFormWithoutFlicker(frm As Form)
        frm.Opacity = 0
        frm.Hide()
        frm.Opacity = 1
    End Sub

End Module
