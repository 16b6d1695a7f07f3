''' <summary>
''' Opens the hours form through frmGlavna's menu on the shared UI thread, then checks that it sits
''' inside frmGlavna with its lists filled and first entries shown.
''' </summary>
Public Class StartTests

    <Fact>
    Public Sub MenuItemOpensTheHoursFormWithTheSampleListsInsideFrmGlavna()
        NaFormi(Async Function()
                    ' OtvoriCasovi clicks the menu item and pumps pending messages once, so the
                    ' form is already loaded when the checks run.
                    Dim forma = OtvoriCasovi()
                    Assert.Same(DorteNex.My.MyProject.Forms.frmGlavna, forma.MdiParent)
                    Assert.True(forma.Visible)
                    Assert.Equal(3, forma.cmbVraboten.Items.Count)
                    Assert.Equal("Петар Петровски", forma.cmbVraboten.Text)
                    Assert.Equal(6, forma.cmbVidCasovi.Items.Count)
                    Assert.Equal("Редовна работа", forma.cmbVidCasovi.Text)
                    Assert.Equal("8", forma.txtCasovi.Text)
                End Function)
    End Sub

End Class
