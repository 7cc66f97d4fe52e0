''' <summary>
''' What the tests share: a fresh company database and settings for each test, one thread for the
''' windows, the program's window started as the program starts it, and message windows closed
''' (their texts kept in Komunikaty).
''' </summary>
Module Pomocnik
    Public ReadOnly Komunikaty As New List(Of String)
    ''' <summary>The log file of errors: the program's name is the test exe's.</summary>
    Public ReadOnly Log_Bledow As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Testy_bledy.log")
    Private ReadOnly Kolejka As New Concurrent.BlockingCollection(Of Action)
    Private Watek As Threading.Thread

    ''' <summary>The sample company anew, the stored settings gone, and the demo state as given.</summary>
    Sub Od_Nowa(Wersja_Demo As Boolean)
        Using polaczenie As New Npgsql.NpgsqlConnection(Configuration.ConfigurationManager.ConnectionStrings("Optima").ConnectionString),
              polecenie As New Npgsql.NpgsqlCommand(IO.File.ReadAllText(Plik("schemat.sql")) & IO.File.ReadAllText(Plik("przyklad.sql")), polaczenie)
            polaczenie.Open()
            polecenie.ExecuteNonQuery()
        End Using
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\Testy", False)
        IO.File.Delete(Log_Bledow)
        JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = Wersja_Demo
        Komunikaty.Clear()
    End Sub

    Function Plik(Nazwa As String) As String
        Return IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Optima", Nazwa)
    End Function

    ''' <summary>The rows of a query on the test database.</summary>
    Function Sql(Zapytanie As String) As DataRow()
        Dim tabela As New DataTable
        Using adapter As New Npgsql.NpgsqlDataAdapter(Zapytanie, Configuration.ConfigurationManager.ConnectionStrings("Optima").ConnectionString)
            adapter.Fill(tabela)
        End Using
        Return tabela.Select()
    End Function

    ''' <summary>Runs the test's steps on the one thread that holds the windows, and waits for them.</summary>
    Sub Na_Watku_UI(Kroki As Action)
        If Watek Is Nothing Then
            Watek = New Threading.Thread(Sub()
                                             For Each krok In Kolejka.GetConsumingEnumerable
                                                 krok()
                                             Next
                                         End Sub) With {.IsBackground = True}
            Watek.Start()
        End If
        Dim blad As Runtime.ExceptionServices.ExceptionDispatchInfo = Nothing
        Using koniec As New Threading.ManualResetEventSlim
            Kolejka.Add(Sub()
                            Try
                                Kroki()
                            Catch ex As Exception
                                blad = Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex)
                            Finally
                                For Each okno In Application.OpenForms.Cast(Of Form).ToArray
                                    okno.Dispose()
                                Next
                                koniec.Set()
                            End Try
                        End Sub)
            koniec.Wait()
        End Using
        blad?.Throw()
    End Sub

    ''' <summary>The program's window, shown as the program shows it; a message window is closed as it opens.</summary>
    Function Uruchom() As JK_WZ_PW.Form1
        Dim zegar As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler zegar.Tick, Sub()
                                   For Each okno In Application.OpenForms.OfType(Of JK_Bibliotekax_4.Form_Komunikat).ToArray
                                       Komunikaty.Add(okno.Tekst.Text)
                                       okno.DialogResult = DialogResult.OK
                                   Next
                               End Sub
        Dim f As New JK_WZ_PW.Form1
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>Chooses a WZ in the list by its number, as a click on its row does.</summary>
    Sub Wybierz_WZ(f As JK_WZ_PW.Form1, Numer As String)
        f.DGV_DOK.CurrentCell = f.DGV_DOK.Rows.Cast(Of DataGridViewRow).First(Function(w) w.Cells("TrN_NumerPelny").Value = Numer).Cells("TrN_NumerPelny")
    End Sub

    ''' <summary>Ticks an item row, as a click on its tick cell does.</summary>
    Sub Zaznacz(f As JK_WZ_PW.Form1, Wiersz As Integer)
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).
            Invoke(f.DGV, {New DataGridViewCellEventArgs(f.DGV.Columns("JK_Zaznaczenie").Index, Wiersz)})
    End Sub
End Module
