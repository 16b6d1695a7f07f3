Imports System.Data.SqlClient
Module modGlavna

    ' The server, database and login come from My.Settings; Pecati hands the report the same login.
    Public Server As String = My.Settings.Server
    Public Baza As String = My.Settings.Baza
    Public KonekcijaGlavna As String = "Data Source=" & Server & ";Initial Catalog=" & Baza & ";User ID=" & My.Settings.Korisnik & ";Password=" & My.Settings.Lozinka

    ' The combo box that F2 was pressed in, and which list the lookup holds (4 employees, 5 kinds of hours).
    Public ComboBoxPrenos As ComboBox
    Public Prebaraj As Integer

    Public dsVraboteni As DataSet
    Public dsNacinNaPresmetka As DataSet

    Public Sub SifrarnikVraboteni()
        dsVraboteni = New DataSet
        Dim adapter As New SqlDataAdapter("SELECT vrabKluc, CONCAT(vrabIme, ' ', vrabPrezime) AS ImePrezime FROM dVraboteni ORDER BY vrabKluc", KonekcijaGlavna)
        adapter.Fill(dsVraboteni, "dVraboteni")
    End Sub
    Public Sub SifrarnikNacinNaPresmetka()
        dsNacinNaPresmetka = New DataSet
        Dim adapter As New SqlDataAdapter("SELECT nacKluc, nacOpis FROM dNacinPresmetka ORDER BY nacKluc", KonekcijaGlavna)
        adapter.Fill(dsNacinNaPresmetka, "dNacinPresmetka")
    End Sub
    ' The lookup gets a view of its own, so sorting the grid leaves the combo box's list as it is.
    Public Sub PopolniGridVraboteni()
        frmPrikazSifrarnik.DataGridView1.DataSource = New DataView(dsVraboteni.Tables(0))
    End Sub
    Public Sub PopolniGridNacinNaPresmetka()
        frmPrikazSifrarnik.DataGridView1.DataSource = New DataView(dsNacinNaPresmetka.Tables(0))
    End Sub

End Module
