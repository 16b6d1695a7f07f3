' The hours form's other jobs: the F2 lookups, Enter as Tab, and Izlez.
Public Class SifrarnikTests

    ''' <summary>
    ''' Only visible lookups count, so one that Odberi has closed drops out of the list.
    ''' </summary>
    Private Function Lookupi() As List(Of DorteNex.frmPrikazSifrarnik)
        Return DorteNex.My.MyProject.Forms.frmGlavna.MdiChildren.OfType(Of DorteNex.frmPrikazSifrarnik).Where(Function(f) f.Visible).ToList()
    End Function

    <Fact>
    Public Sub F2InTheEmployeesOpensOneLookupWhoseRowIsChosenByDoubleClick()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    Await Pritisni(forma.cmbVraboten, "F2")
                    ' A second F2 in the same combo box must not open a second lookup, which
                    ' Assert.Single checks.
                    Await Pritisni(forma.cmbVraboten, "F2")
                    Dim lookup = Assert.Single(Lookupi())
                    Assert.Equal(3, lookup.DataGridView1.Rows.Count)
                    ' This is column 1, the name, of row 2, the third employee with key 3. The
                    ' point is 5 pixels in from the cell's left edge, at mid-height, converted to
                    ' screen coordinates for xdotool.
                    Dim kelija = lookup.DataGridView1.GetCellDisplayRectangle(1, 2, False)
                    Dim tocka = lookup.DataGridView1.PointToScreen(New Drawing.Point(kelija.X + 5, kelija.Y + kelija.Height \ 2))
                    ' Button 1 clicked twice is a double-click, which raises CellDoubleClick and
                    ' so Odberi.
                    Await Xdotool(String.Format("mousemove {0} {1} click --repeat 2 1", tocka.X, tocka.Y))
                    Assert.Empty(Lookupi())
                    Assert.Equal("Горан Николов", forma.cmbVraboten.Text)
                    Assert.Equal("3", forma.txtVraboten.Text)
                End Function)
    End Sub

    <Fact>
    Public Sub F2InTheKindsOpensTheLookupWhoseRowIsChosenByEnter()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    Await Pritisni(forma.cmbVidCasovi, "F2")
                    Dim lookup = Assert.Single(Lookupi())
                    Assert.Equal(6, lookup.DataGridView1.Rows.Count)
                    ' Row 2 of the kinds is key 21. Making it current is all Enter needs, as
                    ' Odberi reads CurrentRow.
                    lookup.DataGridView1.CurrentCell = lookup.DataGridView1.Rows(2).Cells(0)
                    Await Pritisni(lookup.DataGridView1, "Return")
                    Assert.Empty(Lookupi())
                    Assert.Equal("Годишен одмор", forma.cmbVidCasovi.Text)
                    Assert.Equal("21", forma.txtVidCasovi.Text)
                End Function)
    End Sub

    <Fact>
    Public Sub EnterMovesToTheNextFieldAndIzlezClosesTheForm()
        NaFormi(Async Function()
                    Dim forma = OtvoriCasovi()
                    ' Enter in cmbVraboten must move focus on to cmbVidCasovi, as Tab would.
                    Await Pritisni(forma.cmbVraboten, "Return")
                    Assert.Same(forma.cmbVidCasovi, forma.ActiveControl)
                    forma.btnIzlez.PerformClick()
                    ' DoEvents lets the close finish before the form and frmGlavna's MDI children
                    ' are checked.
                    Application.DoEvents()
                    Assert.True(forma.IsDisposed)
                    Assert.Empty(DorteNex.My.MyProject.Forms.frmGlavna.MdiChildren)
                End Function)
    End Sub

End Class
