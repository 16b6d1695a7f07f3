Imports System.Data.SqlClient
Imports System.Threading

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

' Runs the program's forms as the program does, on one UI thread (My.Forms keeps its forms per
' thread), answers its message boxes, and reads the database through the program's own connection.
Module Pomos

    ' The tests run one after another on one UI thread inside a message loop of the program's kind,
    ' as a person's clicks and keys do; the forms they leave open are closed after each.
    Private UI As Control

    Public Sub NaFormi(ByVal test As Func(Of Task))
        If UI Is Nothing Then
            Dim spremno As New ManualResetEvent(False)
            Dim nit As New Thread(Sub()
                                      SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                      UI = New Control
                                      UI.CreateControl()
                                      spremno.Set()
                                      Application.Run()
                                  End Sub) With {.IsBackground = True}
            nit.SetApartmentState(ApartmentState.STA)
            nit.Start()
            spremno.WaitOne()
        End If
        Try
            CType(UI.Invoke(test), Task).GetAwaiter().GetResult()
        Finally
            UI.Invoke(New Action(Sub()
                                     For Each forma As Form In Application.OpenForms.Cast(Of Form).ToList()
                                         forma.Dispose()
                                     Next
                                 End Sub))
        End Try
    End Sub

    ' Real key presses and clicks, as a person gives them.
    Public Async Function Xdotool(ByVal naredba As String) As Task
        Process.Start("xdotool", naredba).WaitForExit()
        Await Task.Delay(500)
    End Function

    Public Async Function Pritisni(ByVal kontrola As Control, ByVal kopce As String) As Task
        kontrola.Focus()
        Await Xdotool("key " & kopce)
    End Function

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
