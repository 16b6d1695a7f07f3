' Records hours of one kind for one employee on each day of a chosen date range as rows of
' dKarnetka, and for kind keys 21 to 24 can also print a decision through a Crystal Reports file.
' btnVnes_Click checks the selections and calls PresmetajDenovi, which loads the employee's unit,
' sector and position and the kind's nacBoja value. It then steps day by day through the range,
' inserting or updating one row per day, and shows the totals. For printing, BrisiPrint empties
' dPrintSQL, PripremiPrint refills it and sets PrintSQL, Tabela and Report, and Pecati reads those
' fields, so they must run in that order after PresmetajDenovi. Form-level fields carry state
' between these methods, above all DataOd, which the day loop advances and ProveriPraznici reads.
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Public Class frmVnesCasoviPoedinecno

#Region " Vnes na casovi za tek mesec "

    ''' <summary>
    ''' Filled by PopolniZaVraboten from dVraboteni and written as text into every row saved for the
    ''' range.
    ''' </summary>
    Dim DelovnaEdinica As Integer
    Dim Sektor As Integer
    Dim RabotnaPozicija As Integer

    ''' <summary>
    ''' DataOd starts as the first day of the range and PresmetajDenovi moves it forward one day at
    ''' a time, so after the loop it holds the day after DataDo.
    ''' </summary>
    Dim DataOd As Date
    Dim DataDo As Date
    ''' <summary>
    ''' VkupnoDenovi counts calendar days, RabotniDenovi counts only weekdays that were written, and
    ''' RabotniCasovi holds their summed hours.
    ''' </summary>
    Dim VkupnoDenovi As Integer
    Dim RabotniDenovi As Integer
    Dim RabotniCasovi As Double
    ''' <summary>
    ''' Set by ProveriPraznici to the number of dNerabotni rows on the current DataOd.
    ''' </summary>
    Dim ImaPraznik As Integer
    ''' <summary>
    ''' Set from nacBoja for the chosen kind and stored in karBoja; callers clear it before each
    ''' lookup.
    ''' </summary>
    Dim Boja As String

    ''' <summary>
    ''' Both combo boxes are bound before the hours box gets its default of 8 per day.
    ''' </summary>
    Private Sub frmCasoviPoedinecno_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Call PopolniSifrarnikVraboteni()
        Call PopolniSifrarnikNacin()
        ' Default daily hours. Every weekday in the range gets this value unless the user changes
        ' it.
        txtCasovi.Text = 8.ToString
    End Sub
    Private Sub frmCasoviPoedinecno_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Enter Then
            ' KeyPreview is on, so Enter in any control moves focus as Tab does. The key is handled
            ' here, so a combo box does not hand it on to the form a second time.
            e.SuppressKeyPress = True
            SendKeys.Send("{TAB}")
        End If
    End Sub
    Private Sub btnVnes_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnVnes.Click
        ' CInt of a missing SelectedValue gives 0, so an empty selection fails here too. Or
        ' evaluates every operand, and all of them are safe to evaluate without a selection.
        If CInt(cmbVraboten.SelectedValue) = 0 Or CInt(cmbVidCasovi.SelectedValue) = 0 Or txtCasovi.Text = "" Or Not IsNumeric(txtCasovi.Text) Then
            MsgBox("Одберете вработен, вид на работа и внесете број на часови за денот", MsgBoxStyle.Information, "Zenvinor")
            Exit Sub
        Else
            ' Only kind keys 21 to 24 offer the printed decision. Either answer still saves the
            ' days.
            If CDbl(cmbVidCasovi.SelectedValue) >= 21 And CDbl(cmbVidCasovi.SelectedValue) <= 24 Then
                Dim odgovor As DialogResult = MsgBox("Дали сакате да испечатите одлука за ГО", MsgBoxStyle.YesNo, "Pelvovex")
                If odgovor = DialogResult.Yes Then
                    ' PresmetajDenovi must run first, because PripremiPrint reads the working-day
                    ' count it puts in txtRabDenovi.
                    Call PresmetajDenovi()
                    Call BrisiPrint()
                    Call PripremiPrint()
                    Call Pecati()
                Else
                    Call PresmetajDenovi()
                End If
            Else
                Call PresmetajDenovi()
            End If
        End If
    End Sub
    Private Sub btnIzlez_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnIzlez.Click
        Me.Close()
    End Sub
#Region " Šifrarnik Vraboten "
    ''' <summary>
    ''' SifrarnikVraboteni is expected to fill dsVraboteni before the combo box is bound to its
    ''' first table.
    ''' </summary>
    Private Sub PopolniSifrarnikVraboteni()

        Call SifrarnikVraboteni()
        ' The members are set before DataSource, so SelectedValueChanged brings the first key.
        cmbVraboten.DisplayMember = "ImePrezime"
        cmbVraboten.ValueMember = "vrabKluc"
        cmbVraboten.DataSource = dsVraboteni.Tables(0)
    End Sub
    Private Sub cmbVraboten_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbVraboten.KeyDown
        ' ComboBoxPrenos is set to this combo box on every key press, not only on F2, before the
        ' lookup form is opened.
        ComboBoxPrenos = cmbVraboten
        If e.KeyCode = Keys.F2 Then
            ' Closing the default instance first means the following access works on a freshly
            ' shown lookup form. Prebaraj is set only after its grid is filled.
            frmPrikazSifrarnik.Close()
            frmPrikazSifrarnik.MdiParent = frmGlavna
            frmPrikazSifrarnik.Show()
            Call PopolniGridVraboteni()
            Prebaraj = 4
        End If
    End Sub
    Private Sub cmbVraboten_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVraboten.SelectedValueChanged
        Try
            ' A failing conversion of SelectedValue is ignored.
            txtVraboten.Text = cmbVraboten.SelectedValue
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Suggest completion is switched off while the list is dropped down and switched back on once
    ''' it closes.
    ''' </summary>
    Private Sub cmbVraboten_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVraboten.TextChanged
        If cmbVraboten.DroppedDown = True Then
            cmbVraboten.AutoCompleteMode = AutoCompleteMode.None
        Else
            If cmbVraboten.AutoCompleteMode <> AutoCompleteMode.Suggest Then
                cmbVraboten.AutoCompleteMode = AutoCompleteMode.Suggest
            End If
        End If
    End Sub
#End Region
#Region " Šifrarnik Vid na casovi "
    ''' <summary>
    ''' Binds the kind combo to dsNacinPresmetka in the same way as the employee combo, showing
    ''' nacOpis and returning nacKluc.
    ''' </summary>
    Private Sub PopolniSifrarnikNacin()

        Call SifrarnikNacinNaPresmetka()
        cmbVidCasovi.DisplayMember = "nacOpis"
        cmbVidCasovi.ValueMember = "nacKluc"
        cmbVidCasovi.DataSource = dsNacinNaPresmetka.Tables(0)
    End Sub
    ''' <summary>
    ''' Same F2 behaviour as the employee combo, with the kind grid and Prebaraj set to 5.
    ''' </summary>
    Private Sub cmbVidCasovi_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles cmbVidCasovi.KeyDown
        ComboBoxPrenos = cmbVidCasovi
        If e.KeyCode = Keys.F2 Then
            frmPrikazSifrarnik.Close()
            frmPrikazSifrarnik.MdiParent = frmGlavna
            frmPrikazSifrarnik.Show()
            Call PopolniGridNacinNaPresmetka()
            Prebaraj = 5
        End If
    End Sub
    ''' <summary>
    ''' txtVidCasovi holds the selected kind key, and PresmetajDenovi compares it numerically with
    ''' 21 and 24.
    ''' </summary>
    Private Sub cmbVidCasovi_SelectedValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVidCasovi.SelectedValueChanged
        Try
            txtVidCasovi.Text = cmbVidCasovi.SelectedValue
        Catch ex As Exception
        End Try
    End Sub
    Private Sub cmbVidCasovi_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmbVidCasovi.TextChanged
        If cmbVidCasovi.DroppedDown = True Then
            cmbVidCasovi.AutoCompleteMode = AutoCompleteMode.None
        Else
            If cmbVidCasovi.AutoCompleteMode <> AutoCompleteMode.Suggest Then
                cmbVidCasovi.AutoCompleteMode = AutoCompleteMode.Suggest
            End If
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Resets the totals, loads the employee and kind data, and then writes one dKarnetka row per
    ''' day of the range. Both branches below carry the same per-day logic, so a change to one must
    ''' also be made in the other.
    ''' </summary>
    Private Sub PresmetajDenovi()

        ' DateTimePicker.Value carries the time of day as well as the date. The comparisons below
        ' use the dates alone.
        DataOd = txtOd.Value.Date
        DataDo = txtDo.Value.Date
        ' Totals are reset on every call. If the start date is after the end date, neither branch
        ' runs and all three totals show 0.
        VkupnoDenovi = 0
        RabotniDenovi = 0
        RabotniCasovi = 0
        Boja = ""
        ' If the employee lookup finds no row, DelovnaEdinica, Sektor and RabotnaPozicija keep the
        ' values from an earlier call, because they are not reset here.
        PopolniZaVraboten()
        PopolniZaNacin()
        BroiPraznici()
        Dim DenovnaNorma As Double
        ' Example: Monday to Sunday at 8 hours, with no holiday, gives 7 days, 5 working days and
        ' 40 hours. Seven rows are written, and the Saturday and Sunday rows carry 0 hours.
        If DataOd < DataDo Then
            ' DateDiff counts the days between the dates, and the +1 includes both ends. For
            ' example, the 1st to the 5th gives 4 + 1 = 5.
            VkupnoDenovi = DateDiff(DateInterval.Day, DataOd, DataDo, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1) + 1
            ' The upper bound is DataDo, the same bound BroiPraznici uses.
            While DataOd <= DataDo
                ' ProveriPraznici reads the form field DataOd, which this loop advances, so it
                ' checks the current day. The test that follows compares the kind with 21 and 24
                ' as numbers.
                ProveriPraznici() ' ako vo toj den ima praznik
                ' tuka proveruvam ako e praznik bez razlika deka li vraboteniot raboti tie denovi se kalkulira kako da ne rabotel
                If CDbl(txtVidCasovi.Text) >= 21 And CDbl(txtVidCasovi.Text) <= 24 And ImaPraznik >= 1 Then
                Else
                    ' Weekend days are still written to dKarnetka, but with 0 hours and without
                    ' adding to the working-day count.
                    If DataOd.DayOfWeek = DayOfWeek.Sunday Or DataOd.DayOfWeek = DayOfWeek.Saturday Then
                        RabotniDenovi = RabotniDenovi + 0
                        RabotniCasovi = RabotniCasovi + 0
                        DenovnaNorma = 0
                    Else
                        RabotniDenovi = RabotniDenovi + 1
                        ' txtCasovi.Text is converted to Double implicitly; btnVnes_Click lets only
                        ' numeric text through. For example, five weekdays at 8 hours give 40.
                        RabotniCasovi = RabotniCasovi + txtCasovi.Text
                        DenovnaNorma = txtCasovi.Text
                    End If
                    ' Each day opens and closes its own connection, so one day's failure does not
                    ' leave a connection open for the next.
                    Dim Konekcija As New SqlConnection
                    Dim Komanda As New SqlCommand
                    Konekcija.ConnectionString = KonekcijaGlavna
                    Dim Upit As String
                    Dim Update As String
                    ' If the INSERT throws for any reason, the same employee and date are written
                    ' with an UPDATE keyed on karKluc and karData. When that finds no row, the
                    ' INSERT's error is raised again.
                    Try
                        Upit = "INSERT INTO dKarnetka(karKluc, karData, karVidRabota1, karOpis1, karCasovi1, karDelEdinica, karSektor, karRabPozicija, karBoja, karDopolna)" _
                            + " values (@Kluc, @Data, @VidRabota, @Opis, @Casovi, @DelEdinica, @Sektor, @RabPozicija, @Boja, @Dopolna)"
                        Komanda.CommandText = Upit
                        Komanda.Connection = Konekcija
                        Konekcija.Open()
                        ' The command that actually runs is this new one, built from the same text
                        ' and connection, and the parameters are added to it.
                        Komanda = New SqlCommand(Upit, Konekcija)
                        Komanda.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
                        ' The date goes to the server as month-first text, not as a Date value.
                        Komanda.Parameters.AddWithValue("@Data", Format(DataOd, "MM/dd/yyyy"))
                        Komanda.Parameters.AddWithValue("@VidRabota", txtVidCasovi.Text)
                        Komanda.Parameters.AddWithValue("@Opis", cmbVidCasovi.Text)
                        ' Str writes the number with a period as decimal separator whatever the
                        ' culture, and puts a leading space before non-negative values, so 8
                        ' becomes " 8".
                        Komanda.Parameters.AddWithValue("@Casovi", Str(DenovnaNorma))
                        Komanda.Parameters.AddWithValue("@DelEdinica", CStr(DelovnaEdinica))
                        Komanda.Parameters.AddWithValue("@Sektor", CStr(Sektor))
                        Komanda.Parameters.AddWithValue("@RabPozicija", CStr(RabotnaPozicija))
                        Komanda.Parameters.AddWithValue("@Boja", Boja)
                        Komanda.Parameters.AddWithValue("@Dopolna", TxtDodatno.Text)
                        Komanda.ExecuteNonQuery()
                        Konekcija.Close()
                    Catch ex As Exception
                        ' Close does nothing on a connection that never opened, so this is also
                        ' safe when the INSERT failed in Open.
                        Konekcija.Close()
                        Update = "UPDATE dKarnetka SET karVidRabota1 = @VidRabota,karCasovi1 = @Casovi,karOpis1 = @Opis" _
                        + ",karDelEdinica = @DelEdinica" _
                        + ",karSektor = @Sektor" _
                        + ",karRabPozicija = @RabPozicija" _
                        + ",karBoja = @Boja" _
                        + ",karDopolna = @Dopolna" _
                        + " WHERE karKluc = @Kluc" _
                        + " AND karData = @Data"
                        Komanda.CommandText = Update
                        Komanda.Connection = Konekcija
                        Konekcija.Open()
                        Komanda = New SqlCommand(Update, Konekcija)
                        Komanda.Parameters.AddWithValue("@VidRabota", txtVidCasovi.Text)
                        Komanda.Parameters.AddWithValue("@Casovi", Str(DenovnaNorma))
                        Komanda.Parameters.AddWithValue("@Opis", cmbVidCasovi.Text)
                        Komanda.Parameters.AddWithValue("@DelEdinica", CStr(DelovnaEdinica))
                        Komanda.Parameters.AddWithValue("@Sektor", CStr(Sektor))
                        Komanda.Parameters.AddWithValue("@RabPozicija", CStr(RabotnaPozicija))
                        Komanda.Parameters.AddWithValue("@Boja", Boja)
                        Komanda.Parameters.AddWithValue("@Dopolna", TxtDodatno.Text)
                        Komanda.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
                        Komanda.Parameters.AddWithValue("@Data", Format(DataOd, "MM/dd/yyyy"))
                        Dim Izmeneti As Integer = Komanda.ExecuteNonQuery()
                        Konekcija.Close()
                        If Izmeneti = 0 Then Throw
                    End Try
                End If
                ' Advancing the field DataOd is what lets the next ProveriPraznici call check the
                ' following day.
                DataOd = DateAdd(DateInterval.Day, 1, DataOd)
            End While

        ElseIf DataOd = DataDo Then
            ' A one-day range takes the same steps as a single pass of the loop above, without
            ' advancing DataOd.
            VkupnoDenovi = 1

            ProveriPraznici() ' ako vo toj den ima praznik
            ' tuka proveruvam ako e praznik bez razlika deka li vraboteniot raboti tie denovi se kalkulira kako da ne rabotel
            If CDbl(txtVidCasovi.Text) >= 21 And CDbl(txtVidCasovi.Text) <= 24 And ImaPraznik >= 1 Then
            Else
                If DataOd.DayOfWeek = DayOfWeek.Sunday Or DataOd.DayOfWeek = DayOfWeek.Saturday Then
                    RabotniDenovi = RabotniDenovi + 0
                    RabotniCasovi = RabotniCasovi + 0
                    DenovnaNorma = 0
                Else
                    RabotniDenovi = RabotniDenovi + 1
                    ' RabotniCasovi is assigned rather than added. It was reset to 0 above, so the
                    ' result equals the loop's sum for one day.
                    RabotniCasovi = txtCasovi.Text
                    DenovnaNorma = txtCasovi.Text
                End If
                Dim Konekcija As New SqlConnection
                Dim Komanda As New SqlCommand
                Konekcija.ConnectionString = KonekcijaGlavna
                Dim Upit As String
                Dim Update As String
                ' Same insert-then-update pair as in the loop. An UPDATE that changes no row
                ' raises the INSERT's error again.
                Try
                    Upit = "INSERT INTO dKarnetka(karKluc, karData, karVidRabota1, karOpis1, karCasovi1, karDelEdinica, karSektor, karRabPozicija, karBoja, karDopolna)" _
                        + " values (@Kluc, @Data, @VidRabota, @Opis, @Casovi, @DelEdinica, @Sektor, @RabPozicija, @Boja, @Dopolna)"
                    Komanda.CommandText = Upit
                    Komanda.Connection = Konekcija
                    Konekcija.Open()
                    Komanda = New SqlCommand(Upit, Konekcija)
                    Komanda.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
                    Komanda.Parameters.AddWithValue("@Data", Format(DataOd, "MM/dd/yyyy"))
                    Komanda.Parameters.AddWithValue("@VidRabota", txtVidCasovi.Text)
                    Komanda.Parameters.AddWithValue("@Opis", cmbVidCasovi.Text)
                    Komanda.Parameters.AddWithValue("@Casovi", Str(DenovnaNorma))
                    Komanda.Parameters.AddWithValue("@DelEdinica", CStr(DelovnaEdinica))
                    Komanda.Parameters.AddWithValue("@Sektor", CStr(Sektor))
                    Komanda.Parameters.AddWithValue("@RabPozicija", CStr(RabotnaPozicija))
                    Komanda.Parameters.AddWithValue("@Boja", Boja)
                    Komanda.Parameters.AddWithValue("@Dopolna", TxtDodatno.Text)
                    Komanda.ExecuteNonQuery()
                    Konekcija.Close()
                Catch ex As Exception
                    Konekcija.Close()
                    Update = "UPDATE dKarnetka SET karVidRabota1 = @VidRabota,karCasovi1 = @Casovi,karOpis1 = @Opis" _
                    + ",karDelEdinica = @DelEdinica" _
                    + ",karSektor = @Sektor" _
                    + ",karRabPozicija = @RabPozicija" _
                    + ",karBoja = @Boja" _
                    + ",karDopolna = @Dopolna" _
                    + " WHERE karKluc = @Kluc" _
                    + " AND karData = @Data"
                    Komanda.CommandText = Update
                    Komanda.Connection = Konekcija
                    Konekcija.Open()
                    Komanda = New SqlCommand(Update, Konekcija)
                    Komanda.Parameters.AddWithValue("@VidRabota", txtVidCasovi.Text)
                    Komanda.Parameters.AddWithValue("@Casovi", Str(DenovnaNorma))
                    Komanda.Parameters.AddWithValue("@Opis", cmbVidCasovi.Text)
                    Komanda.Parameters.AddWithValue("@DelEdinica", CStr(DelovnaEdinica))
                    Komanda.Parameters.AddWithValue("@Sektor", CStr(Sektor))
                    Komanda.Parameters.AddWithValue("@RabPozicija", CStr(RabotnaPozicija))
                    Komanda.Parameters.AddWithValue("@Boja", Boja)
                    Komanda.Parameters.AddWithValue("@Dopolna", TxtDodatno.Text)
                    Komanda.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
                    Komanda.Parameters.AddWithValue("@Data", Format(DataOd, "MM/dd/yyyy"))
                    Dim Izmeneti As Integer = Komanda.ExecuteNonQuery()
                    Konekcija.Close()
                    If Izmeneti = 0 Then Throw
                End Try
            End If
        End If

        ' The totals are converted implicitly to text. PripremiPrint later reads txtRabDenovi back
        ' as the working-day count.
        txtDenovi.Text = VkupnoDenovi
        txtRabDenovi.Text = RabotniDenovi
        txtBrojSaati.Text = RabotniCasovi
    End Sub
    ''' <summary>
    ''' This counts dNerabotni rows from txtOd up to and including txtDo. The count is
    ''' only displayed and is not used in the totals. Local dates are used so that the field DataOd
    ''' is left untouched.
    ''' </summary>
    Private Sub BroiPraznici()
        ' The values keep their time of day, but Format writes only the date, so the time has no
        ' effect on the query.
        Dim DataOd As Date = txtOd.Value
        Dim DataDo As Date = txtDo.Value
        Dim Praznici As Integer = 0

        Dim Konekcija As New SqlConnection
        Dim Komanda As New SqlCommand
        Dim Reader As SqlDataReader
        Konekcija.ConnectionString = KonekcijaGlavna
        ' The range is inclusive at both ends. Dates are written into the SQL text month first
        ' rather than passed as parameters.
        Dim Upit As String = "SELECT COUNT(nerKluc) FROM dNerabotni WHERE nerData >=  '" _
        + (Format(DataOd, "MM/dd/yyyy")) + "' AND nerData <=  '" + (Format(DataDo, "MM/dd/yyyy")) + "' "
        Komanda.CommandText = Upit
        Komanda.Connection = Konekcija
        Konekcija.Open()
        Komanda = New SqlCommand(Upit, Konekcija)
        Reader = Komanda.ExecuteReader
        ' COUNT returns one row. If its value cannot be converted, Praznici stays 0.
        If Reader.HasRows Then
            While Reader.Read
                Try
                    Praznici = Reader.GetValue(0)
                Catch ex As Exception
                End Try
            End While
        End If
        Konekcija.Close()

        txtPraznici.Text = Praznici

    End Sub
    ''' <summary>
    ''' Loads the selected employee's unit, position and sector into the form fields that
    ''' PresmetajDenovi writes to every row.
    ''' </summary>
    Private Sub PopolniZaVraboten()

        Dim Konekcija As New SqlConnection
        Dim Komanda As New SqlCommand
        Dim Reader As SqlDataReader
        Konekcija.ConnectionString = KonekcijaGlavna
        ' The key comes from the combo box through CInt and is placed into the SQL text.
        Dim Upit As String = "SELECT vrabDelEdinica, vrabRabPozicija, vrabSektor FROM dVraboteni WHERE vrabKluc = " & CInt(cmbVraboten.SelectedValue) & ""
        Komanda.CommandText = Upit
        Komanda.Connection = Konekcija
        Konekcija.Open()
        Komanda = New SqlCommand(Upit, Konekcija)
        Reader = Komanda.ExecuteReader
        If Reader.HasRows Then
            While Reader.Read
                Try
                    ' Column order matters: the second column, vrabRabPozicija, feeds
                    ' RabotnaPozicija, and the third, vrabSektor, feeds Sektor.
                    DelovnaEdinica = Reader.GetValue(0)
                    RabotnaPozicija = Reader.GetValue(1)
                    Sektor = Reader.GetValue(2)
                Catch ex As Exception
                End Try
            End While
        End If
        Konekcija.Close()
    End Sub
    ''' <summary>
    ''' Reads nacBoja for the selected kind into Boja. If no row matches, Boja stays as the caller
    ''' reset it.
    ''' </summary>
    Private Sub PopolniZaNacin()

        Dim Konekcija As New SqlConnection
        Dim Komanda As New SqlCommand
        Dim Reader As SqlDataReader
        Konekcija.ConnectionString = KonekcijaGlavna
        Dim Upit As String = "SELECT nacBoja FROM dNacinPresmetka WHERE nacKluc = " & CInt(cmbVidCasovi.SelectedValue) & ""
        Komanda.CommandText = Upit
        Komanda.Connection = Konekcija
        Konekcija.Open()
        Komanda = New SqlCommand(Upit, Konekcija)
        Reader = Komanda.ExecuteReader
        If Reader.HasRows Then
            While Reader.Read
                Try
                    Boja = Reader.GetValue(0)
                Catch ex As Exception
                End Try
            End While
        End If
        Konekcija.Close()
    End Sub
    ''' <summary>
    ''' Counts dNerabotni rows dated exactly on the form field DataOd. ImaPraznik is set to 0 when
    ''' no row comes back or the value cannot be converted.
    ''' </summary>
    Private Sub ProveriPraznici()

        Dim Konekcija As New SqlConnection
        Dim Komanda As New SqlCommand
        Dim Reader As SqlDataReader
        Konekcija.ConnectionString = KonekcijaGlavna
        ' Only the date part of DataOd is written into the query, as month-first text.
        Dim Upit As String = "SELECT COUNT(nerKluc) FROM dNerabotni WHERE nerData =  '" + (Format(DataOd, "MM/dd/yyyy")) + "' "
        Komanda.CommandText = Upit
        Komanda.Connection = Konekcija
        Konekcija.Open()
        Komanda = New SqlCommand(Upit, Konekcija)
        Reader = Komanda.ExecuteReader
        If Reader.HasRows Then
            While Reader.Read
                Try
                    ' ImaPraznik holds the number of matching rows, and the caller tests for
                    ' one or more.
                    ImaPraznik = Reader.GetValue(0)
                Catch ex As Exception
                    ImaPraznik = 0
                End Try
            End While
        Else
            ImaPraznik = 0
        End If
        Konekcija.Close()
    End Sub

    ''' <summary>
    ''' PrintSQL, Tabela and Report are set by PripremiPrint and read by Pecati, which builds the
    ''' report from them.
    ''' </summary>
    Dim PrintSQL As String
    Dim Tabela As String
    Dim Report As String
    ''' <summary>
    ''' Deletes every row of dPrintSQL without a filter, so the rows PripremiPrint inserts are the
    ''' only ones Pecati reads.
    ''' </summary>
    Private Sub BrisiPrint()
        Dim Konekcija As New SqlConnection
        Dim Komanda As New SqlCommand
        Dim BrisiIzPrint As String = "DELETE FROM dPrintSQL"
        Konekcija.ConnectionString = KonekcijaGlavna
        Komanda.CommandText = BrisiIzPrint
        Komanda.Connection = Konekcija
        Konekcija.Open()
        Komanda.ExecuteNonQuery()
        Konekcija.Close()
    End Sub
    ''' <summary>
    ''' Builds the printed decision's data: employee name and position, working-day count, start and
    ''' end dates, and return date, inserted as dPrintSQL rows.
    ''' </summary>
    Private Sub PripremiPrint()

        ' DataVrakanje, the day of return to work, starts on the day after the end date.
        Dim DataDo As Date = txtDo.Value
        Dim DataVrakanje As Date = DateAdd(DateInterval.Day, 1, DataDo)
        ' The lookups of PresmetajDenovi are repeated. The totals are reset but not shown again,
        ' so the text boxes keep the values from the earlier save.
        VkupnoDenovi = 0
        RabotniDenovi = 0
        RabotniCasovi = 0
        Boja = ""
        PopolniZaVraboten()
        PopolniZaNacin()
        BroiPraznici()

        Dim Rabotno As Integer = 0
        If DataVrakanje.DayOfWeek = DayOfWeek.Sunday Or DataVrakanje.DayOfWeek = DayOfWeek.Saturday Then
            ' DataVrakanje is moved past Saturday and Sunday to the first weekday after the leave.
            ' For example, a leave ending on Friday gives Monday. Holidays are not skipped.
            While DataVrakanje.DayOfWeek = DayOfWeek.Sunday Or DataVrakanje.DayOfWeek = DayOfWeek.Saturday
                DataVrakanje = DateAdd(DateInterval.Day, 1, DataVrakanje)
            End While
        End If

        ' Rabotno comes from the text box that PresmetajDenovi filled, not from RabotniDenovi,
        ' which was just reset to 0.
        Rabotno = txtRabDenovi.Text
        Dim Brojac As Integer = 1
        Dim Konekcija As New SqlConnection
        Dim Komanda As New SqlCommand
        Dim adapter As SqlDataAdapter
        Dim dataset As DataSet
        Dim Reader As SqlDataReader
        Dim PomIme As String
        Dim PomPrezime As String
        Dim PomRabPozicija As String
        Konekcija.ConnectionString = KonekcijaGlavna
        ' PrintSQL and Tabela are what Pecati later uses. PrintSQL stays this employee query
        ' unless the reader below returns a row.
        Tabela = "dVraboteni"
        Dim VratiPodatoci As String = "SELECT vrabKluc, vrabIme, vrabPrezime, vrabRabPozicija, rpoKluc, rpoIme FROM dVraboteni, dRabPozicija WHERE vrabRabPozicija = rpoKluc AND vrabKluc = @Kluc"
        PrintSQL = VratiPodatoci
        Komanda.CommandText = VratiPodatoci
        Komanda.Connection = Konekcija
        adapter = New SqlDataAdapter(VratiPodatoci, Konekcija)
        adapter.SelectCommand.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
        dataset = New DataSet
        adapter.Fill(dataset, "dVraboteni")
        Konekcija.Open()
        Komanda = New SqlCommand(VratiPodatoci, Konekcija)
        Komanda.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
        Reader = Komanda.ExecuteReader
        ' One dPrintSQL row is inserted for each matching employee row, numbered by Brojac from 1
        ' and all with print key 2.
        If Reader.HasRows Then
            While Reader.Read
                PomIme = Reader.GetValue(1)
                PomPrezime = Reader.GetValue(2)
                PomRabPozicija = Reader.GetValue(5)
                ' A second connection is used because Konekcija stays busy with the open reader
                ' and cannot run another command on the same connection at the same time.
                Dim KonekcijaPrint As New SqlConnection
                Dim KomandaPrint As New SqlCommand
                KonekcijaPrint.ConnectionString = KonekcijaGlavna
                Dim UpitPrint As String
                UpitPrint = "INSERT INTO dPrintSQL(prtsPrintKluc, prtsBrojac, prtsTxt2, prtsTxt3, prtsTxt4, prtsBroj2, prtsData1, prtsData2, prtsData3)" _
                 + " values ('2', @Brojac, @Ime, @Prezime, @RabPozicija, @Rabotno, @Data1, @Data2, @Data3)"
                ' Report and PrintSQL switch to the decision layout and to a query over the
                ' dPrintSQL columns filled here.
                Report = "crResenieGONovo.rpt"
                PrintSQL = "SELECT prtsPrintKluc, prtsBrojac, prtsTxt2, prtsTxt3, prtsTxt4, prtsBroj2, prtsData1, prtsData2, prtsData3 FROM dPrintSQL"
                KomandaPrint.CommandText = UpitPrint
                KomandaPrint.Connection = KonekcijaPrint
                KonekcijaPrint.Open()
                KomandaPrint = New SqlCommand(UpitPrint, KonekcijaPrint)
                KomandaPrint.Parameters.AddWithValue("@Brojac", CStr(Brojac))
                KomandaPrint.Parameters.AddWithValue("@Ime", PomIme)
                KomandaPrint.Parameters.AddWithValue("@Prezime", PomPrezime)
                KomandaPrint.Parameters.AddWithValue("@RabPozicija", PomRabPozicija)
                KomandaPrint.Parameters.AddWithValue("@Rabotno", CStr(Rabotno))
                ' The dates are written as month-first text with dashes. The start and end dates
                ' are taken straight from the pickers, including the time of day.
                KomandaPrint.Parameters.AddWithValue("@Data1", Format(txtOd.Value, "MM-dd-yyyy"))
                KomandaPrint.Parameters.AddWithValue("@Data2", Format(txtDo.Value, "MM-dd-yyyy"))
                KomandaPrint.Parameters.AddWithValue("@Data3", Format(DataVrakanje, "MM-dd-yyyy"))
                KomandaPrint.ExecuteNonQuery()
                KonekcijaPrint.Close()
                Brojac = Brojac + 1
            End While
        End If
        Konekcija.Close()
    End Sub
    ''' <summary>
    ''' Fills a DataSet from PrintSQL into table Tabela, loads the report file named by Report from
    ''' the program folder, and shows it in frmPecati as an MDI child.
    ''' </summary>
    Private Sub Pecati()
        Dim oDs As New DataSet
        Dim oDA As New SqlDataAdapter
        Dim oCn As New SqlConnection
        oCn.ConnectionString = KonekcijaGlavna
        oDA.SelectCommand = New SqlCommand(PrintSQL, oCn)
        ' PrintSQL may still be the employee query of PripremiPrint, which takes @Kluc.
        oDA.SelectCommand.Parameters.AddWithValue("@Kluc", txtVraboten.Text)
        ' Fill opens and closes oCn itself. The extra @Kluc parameter matters only when PrintSQL
        ' is the employee query.
        oDA.Fill(oDs, Tabela)

        Dim sRptPath As String = My.Settings.PatekaProgram & "\" & Report
        ' The exception is not caught here or in btnVnes_Click, so a missing report file ends the
        ' print after the days are already saved.
        If Not System.IO.File.Exists(sRptPath) Then
            Throw New System.Exception("Unable to locate report file:" + vbCrLf + sRptPath)
        End If
        Dim oRpt As ReportDocument = New ReportDocument
        oRpt.Load(sRptPath)
        ' The first data source connection of the report is pointed at Server and Baza with the
        ' credentials from the settings, before VerifyDatabase runs.
        oRpt.DataSourceConnections.Item(0).SetConnection(Server, Baza, My.Settings.Korisnik, My.Settings.Lozinka)
        oRpt.VerifyDatabase()
        ' The report is given the filled DataSet as its data.
        oRpt.SetDataSource(oDs)
        frmPecati.Text = "Прегледи"
        frmPecati.StartPosition = FormStartPosition.CenterScreen
        ' The viewer's refresh, close and group-tree buttons are hidden before the report is
        ' attached and the form is shown.
        frmPecati.CrystalReportViewer1.ShowRefreshButton = False
        frmPecati.CrystalReportViewer1.ShowCloseButton = False
        frmPecati.CrystalReportViewer1.ShowGroupTreeButton = False
        frmPecati.CrystalReportViewer1.ReportSource = oRpt
        frmPecati.MdiParent = frmGlavna
        frmPecati.Show()
    End Sub

#End Region

End Class
