''' <summary>
''' The menu item shows the default frmVnesCasoviPoedinecno instance as an MDI child inside this
''' window.
''' </summary>
Public Class frmGlavna

    Private Sub mnuRabotniCasovi_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRabotniCasovi.Click
        frmVnesCasoviPoedinecno.MdiParent = Me
        frmVnesCasoviPoedinecno.Show()
    End Sub

End Class
