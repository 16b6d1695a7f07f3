Imports System.Data.SqlClient
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's forms as the program does, on one UI thread (My.Forms keeps its forms per
' thread), answers its message boxes, and reads the database through the program's own connection.
Module Pomos

    Public Sub NaFormi(ByVal test As Action)
        Dim greska As Exception = Nothing
        Dim nit As New Thread(Sub()
                                  Try
                                      test()
                                  Catch ex As Exception
                                      greska = ex
                                  Finally
                                      For Each forma As Form In Application.OpenForms.Cast(Of Form).ToList()
                                          forma.Dispose()
                                      Next
                                  End Try
                              End Sub)
        nit.SetApartmentState(ApartmentState.STA)
        nit.Start()
        nit.Join()
        If greska IsNot Nothing Then Throw New Exception(greska.Message, greska)
    End Sub

    ' frmGlavna as the program creates it, and its menu item opening the hours form inside it.
    Public Function OtvoriCasovi() As DorteNex.frmVnesCasoviPoedinecno
        DorteNex.My.MyProject.Forms.frmGlavna.Show()
        DorteNex.My.MyProject.Forms.frmGlavna.mnuRabotniCasovi.PerformClick()
        Application.DoEvents()
        Return DorteNex.My.MyProject.Forms.frmVnesCasoviPoedinecno
    End Function

    ' Answers every message box that opens while akcija runs, and returns their captions.
    Public Function Odgovori(ByVal odgovor As DialogResult, ByVal akcija As Action) As List(Of String)
        Dim naslovi As New List(Of String)
        Dim tajmer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler tajmer.Tick, Sub()
                                    For Each forma As Form In Application.OpenForms.Cast(Of Form).ToList()
                                        If forma.GetType().Name = "MessageBoxForm" AndAlso forma.Visible Then
                                            naslovi.Add(forma.Text)
                                            forma.DialogResult = odgovor
                                        End If
                                    Next
                                End Sub
        tajmer.Start()
        Try
            akcija()
        Finally
            tajmer.Dispose()
        End Try
        Return naslovi
    End Function

    Public Function Citaj(ByVal upit As String) As DataTable
        Dim tabela As New DataTable
        Using adapter As New SqlDataAdapter(upit, DorteNex.KonekcijaGlavna)
            adapter.Fill(tabela)
        End Using
        Return tabela
    End Function

End Module
