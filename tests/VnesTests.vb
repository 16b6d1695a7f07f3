' Entering hours (btnVnes): the form's totals and the dKarnetka rows it writes.
Public Class VnesTests

    ''' <summary>
    ''' Sets employee, kind and range, then clicks btnVnes, answering each message box with odgovor.
    ''' It returns the boxes' captions, so an empty list means no box opened.
    ''' </summary>
    Private Function Vnesi(ByVal forma As DorteNex.frmVnesCasoviPoedinecno, ByVal vraboten As Integer, ByVal vid As Integer,
                           ByVal od As Date, ByVal [do] As Date, ByVal odgovor As DialogResult) As List(Of String)
        forma.cmbVraboten.SelectedValue = vraboten
        forma.cmbVidCasovi.SelectedValue = vid
        forma.txtOd.Value = od
        forma.txtDo.Value = [do]
        Return Odgovori(odgovor, Sub() forma.btnVnes.PerformClick())
    End Function

    ''' <summary>
    ''' Compares all four totals at once, as text, in the order days, working days, hours, holidays.
    ''' </summary>
    Private Sub ProveriVkupno(ByVal forma As DorteNex.frmVnesCasoviPoedinecno, ByVal denovi As String, ByVal rabotni As String, ByVal casovi As String, ByVal praznici As String)
        Assert.Equal({denovi, rabotni, casovi, praznici}, {forma.txtDenovi.Text, forma.txtRabDenovi.Text, forma.txtBrojSaati.Text, forma.txtPraznici.Text})
    End Sub

    <Fact>
    Public Sub AWeekForTheEmployeeAndKindSelectedOnOpeningWritesARowADay()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    ' 1 to 7 December 2026 runs Tuesday to Monday: 7 days, 5 weekdays, and 5 × 8 =
                    ' 40 hours at the preset 8.
                    forma.txtOd.Value = New Date(2026, 12, 1)
                    forma.txtDo.Value = New Date(2026, 12, 7)
                    forma.btnVnes.PerformClick()
                    ' The holiday on the 8th, the day after the range, is not counted.
                    ProveriVkupno(forma, "7", "5", "40", "0")
                    ' The query reaches the 8th, so a row written for the holiday after the range
                    ' would raise the count past 7.
                    Dim redovi = Citaj("SELECT karData, karVidRabota1, karCasovi1 FROM dKarnetka WHERE karKluc = 1 AND karData >= '2026-12-01' AND karData <= '2026-12-08' ORDER BY karData")
                    Assert.Equal(7, redovi.Rows.Count)
                    Assert.Equal(New Date(2026, 12, 7), redovi.Rows(6)("karData"))
                    ' Tuesday to Friday and Monday get 8 hours each; the Saturday and Sunday rows
                    ' are written with 0.
                    Assert.Equal({8.0, 8, 8, 8, 0, 0, 8}, redovi.Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("karCasovi1"))).ToArray())
                    Assert.All(redovi.Rows.Cast(Of DataRow)(), Sub(r) Assert.Equal(1, r("karVidRabota1")))
                End Function)
    End Sub

    <Fact>
    Public Sub AHolidayIsWorkedForAWorkKindAndSkippedForALeaveKind()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    ' Kind 2 from Friday the 4th to Wednesday the 9th gives 6 days and 4 working
                    ' days, with the 8th worked. That makes 32 hours and 1 holiday, with a row for
                    ' each day and no message box.
                    Assert.Empty(Vnesi(forma, 2, 2, New Date(2026, 12, 4), New Date(2026, 12, 9), DialogResult.None))
                    ProveriVkupno(forma, "6", "4", "32", "1")
                    Assert.Equal(6, Citaj("SELECT karData FROM dKarnetka WHERE karKluc = 2 AND karData >= '2026-12-04' AND karData <= '2026-12-10'").Rows.Count)

                    ' Leave kind 21 over the same range shows one box, answered No, and leaves the
                    ' 8th out: 3 working days, 24 hours and 5 rows.
                    Assert.Equal({"Pelvovex"}, Vnesi(forma, 3, 21, New Date(2026, 12, 4), New Date(2026, 12, 9), DialogResult.No))
                    ProveriVkupno(forma, "6", "3", "24", "1")
                    Dim redovi = Citaj("SELECT karData FROM dKarnetka WHERE karKluc = 3 AND karData >= '2026-12-04' AND karData <= '2026-12-10'")
                    Assert.Equal(5, redovi.Rows.Count)
                    Assert.DoesNotContain(New Date(2026, 12, 8), redovi.Rows.Cast(Of DataRow)().Select(Function(r) CDate(r("karData"))))
                End Function)
    End Sub

    <Fact>
    Public Sub ASingleDayWritesOneRowThatAnotherKindUpdates()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    ' txtOd a second after txtDo, as when both pickers keep the moment they were made.
                    Vnesi(forma, 1, 1, New Date(2026, 12, 10, 9, 0, 1), New Date(2026, 12, 10, 9, 0, 0), DialogResult.None)
                    ' Thursday 10 December counts as 1 day, 1 working day and 8 hours despite the
                    ' seconds, so the range goes by date alone.
                    ProveriVkupno(forma, "1", "1", "8", "0")
                    Vnesi(forma, 1, 2, New Date(2026, 12, 10), New Date(2026, 12, 10), DialogResult.None)
                    Dim redovi = Citaj("SELECT karVidRabota1, karOpis1, karCasovi1 FROM dKarnetka WHERE karKluc = 1 AND karData = '2026-12-10'")
                    ' The second kind on the same day leaves one row, whose kind and karOpis1 now
                    ' come from kind 2.
                    Assert.Equal(1, redovi.Rows.Count)
                    Assert.Equal(2, redovi.Rows(0)("karVidRabota1"))
                    Assert.Equal("Прекувремена работа", redovi.Rows(0)("karOpis1"))
                End Function)
    End Sub

    <Fact>
    Public Sub AnEmptyOrNonNumericHoursFieldGivesTheMessageAndWritesNothing()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    forma.txtCasovi.Text = ""
                    ' An empty hours field gives one message box, answered OK.
                    Assert.Equal({"Zenvinor"}, Vnesi(forma, 3, 1, New Date(2026, 12, 11), New Date(2026, 12, 11), DialogResult.OK))
                    ' Saturday to Monday: the weekend's rows would come before the first weekday's hours.
                    forma.txtCasovi.Text = "осум"
                    Assert.Equal({"Zenvinor"}, Vnesi(forma, 3, 1, New Date(2026, 12, 12), New Date(2026, 12, 14), DialogResult.OK))
                    ' Neither attempt wrote a row anywhere from the 11th to the 14th, weekend days
                    ' included.
                    Assert.Equal(0, Citaj("SELECT karData FROM dKarnetka WHERE karKluc = 3 AND karData >= '2026-12-11' AND karData <= '2026-12-14'").Rows.Count)
                End Function)
    End Sub

End Class
