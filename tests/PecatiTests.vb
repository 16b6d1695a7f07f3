' The leave decision: dPrintSQL gets the employee's row, and frmPecati shows it inside frmGlavna.
Public Class PecatiTests

    ''' <summary>
    ''' Books kind 21, Годишен одмор in the kinds list, for one employee and range. It answers Yes
    ''' to each message box and returns their captions.
    ''' </summary>
    Private Function Odluka(ByVal forma As DorteNex.frmVnesCasoviPoedinecno, ByVal vraboten As Integer, ByVal od As Date, ByVal [do] As Date) As List(Of String)
        forma.cmbVraboten.SelectedValue = vraboten
        forma.cmbVidCasovi.SelectedValue = 21
        forma.txtOd.Value = od
        forma.txtDo.Value = [do]
        Return Odgovori(DialogResult.Yes, Sub() forma.btnVnes.PerformClick())
    End Function

    <Fact>
    Public Sub YesPrintsOnlyTheLastEmployeesRowInTheViewerInsideFrmGlavna()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    ' An earlier decision for employee 3 comes first, so the single grid row and
                    ' the single dPrintSQL row checked below show that only the last employee's
                    ' data is kept for the report.
                    Odluka(forma, 3, New Date(2026, 12, 21), New Date(2026, 12, 22))
                    ' Monday to Friday: the first weekday after the leave is the next Monday.
                    Assert.Equal({"Pelvovex"}, Odluka(forma, 2, New Date(2026, 12, 14), New Date(2026, 12, 18)))
                    Dim pecati = DorteNex.My.MyProject.Forms.frmPecati
                    Assert.Same(DorteNex.My.MyProject.Forms.frmGlavna, pecati.MdiParent)
                    Assert.True(pecati.Visible)
                    Dim red = Assert.Single(pecati.CrystalReportViewer1.Grid.Rows.Cast(Of DataGridViewRow)())
                    ' 14 to 18 December 2026 is Monday to Friday, hence 5 in prtsBroj2; dates are
                    ' formatted to text so that one array compares all the cells.
                    Assert.Equal({"Марија", "Стојанова", "Возач", "5", "12/14/2026", "12/18/2026", "12/21/2026"},
                                 {"prtsTxt2", "prtsTxt3", "prtsTxt4", "prtsBroj2", "prtsData1", "prtsData2", "prtsData3"}.Select(Function(k) If(TypeOf red.Cells(k).Value Is Date, Format(red.Cells(k).Value, "MM/dd/yyyy"), CStr(red.Cells(k).Value))).ToArray())
                    Assert.Equal(1, Citaj("SELECT prtsBrojac FROM dPrintSQL").Rows.Count)
                End Function)
    End Sub

    <Fact>
    Public Sub AMissingReportFileGivesTheCodesException()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    ' The report file is moved aside to make it missing, and the Finally puts it
                    ' back so that later tests can still print.
                    IO.File.Move("crResenieGONovo.rpt", "crResenieGONovo.rpt.tmp")
                    Try
                        Dim greska = Assert.ThrowsAny(Of Exception)(Sub() Odluka(forma, 3, New Date(2026, 12, 28), New Date(2026, 12, 29)))
                        ' GetBaseException reaches the innermost exception, past whatever wraps it
                        ' on its way out of the click.
                        Assert.StartsWith("Unable to locate report file:", greska.GetBaseException().Message)
                        ' No frmPecati may be left open inside frmGlavna when loading fails.
                        Assert.False(DorteNex.My.MyProject.Forms.frmGlavna.MdiChildren.OfType(Of DorteNex.frmPecati).Any())
                    Finally
                        IO.File.Move("crResenieGONovo.rpt.tmp", "crResenieGONovo.rpt")
                    End Try
                End Function)
    End Sub

End Class
