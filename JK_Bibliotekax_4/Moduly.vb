Public Module JK_Module1
    ''' <summary>The settings the program registers; the settings editor lists them.</summary>
    Public MyApp_Par_Dodatkowe As New JK_Struktury.MyApp_Par_Dodatkowe_Class
    ''' <summary>True: errors shown in the status window are also appended to the log file.</summary>
    Public _Bledy_Do_Logu As Boolean

    ''' <summary>The program's name: the settings key and the log file are named after it.</summary>
    Public ReadOnly Property Nazwa_Programu As String
        Get
            Return Reflection.Assembly.GetEntryAssembly.GetName.Name
        End Get
    End Property
End Module

Public Module JK_Struktury

    Public Class MyApp_Par_Dodatkowe_Class
        Public ReadOnly Lista As New List(Of Par_Dodatkowy)

        ''' <summary>Registers a setting; its caption is its key, so registering it again replaces it.</summary>
        Public Sub AddNew(Opcja As Boolean, Nazwa As String, Domyslna As String, Optional Opis As String = "",
                          Optional Typ As Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow = Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Tekst,
                          Optional Wartosci() As String = Nothing)
            Lista.RemoveAll(Function(p) p.Nazwa = Nazwa)
            Lista.Add(New Par_Dodatkowy With {.Nazwa = Nazwa, .Domyslna = Domyslna, .Typ = Typ, .Wartosci = Wartosci})
        End Sub

        Public Class Par_Dodatkowy
            Public Enum MyApp_Par_Dodatkowe_Enum_Typ_Elementow
                Tekst
                Przełącznik
            End Enum
            Public Nazwa, Domyslna As String, Typ As MyApp_Par_Dodatkowe_Enum_Typ_Elementow, Wartosci() As String
        End Class
    End Class

    Public Class Dostawy_Class
        ''' <summary>Nothing until the first delivery is added.</summary>
        Public ListaDostaw As List(Of Dostawa_Class)

        Public Sub Dodaj_Dostawe(Dostawa As Dostawa_Class)
            If ListaDostaw Is Nothing Then ListaDostaw = New List(Of Dostawa_Class)
            ListaDostaw.Add(Dostawa)
        End Sub

        ''' <summary>One delivery with its quantity and features 1–10; a code left unset stays Nothing.</summary>
        Public Class Dostawa_Class
            Public Ilosc As Decimal
            Public Format_1, Format_2, Format_3, Format_4, Format_5, Format_6, Format_7, Format_8, Format_9, Format_10 As Integer
            Public Kod_1, Kod_2, Kod_3, Kod_4, Kod_5, Kod_6, Kod_7, Kod_8, Kod_9, Kod_10 As String
            Public Wartosc_1, Wartosc_2, Wartosc_3, Wartosc_4, Wartosc_5, Wartosc_6, Wartosc_7, Wartosc_8, Wartosc_9, Wartosc_10 As String
        End Class
    End Class
End Module

''' <summary>Settings, stored per user in the registry under the program's name.</summary>
Public Module JK_Rejestry
    Private Function Klucz() As Microsoft.Win32.RegistryKey
        Return Microsoft.Win32.Registry.CurrentUser.CreateSubKey("Software\" & Nazwa_Programu)
    End Function

    ''' <summary>The stored value of a setting, else its registered default.</summary>
    Public Function Rejestr_Odczytaj(Nazwa As String, Opcja As Boolean) As Object
        Using k = Klucz()
            Dim wartosc = k.GetValue(Nazwa)
            If wartosc IsNot Nothing Then Return wartosc
        End Using
        Dim p = MyApp_Par_Dodatkowe.Lista.Find(Function(x) x.Nazwa = Nazwa)
        Return If(p Is Nothing, "", p.Domyslna)
    End Function

    Public Sub Rejestr_Zapisz(Nazwa As String, Wartosc As String)
        Using k = Klucz()
            k.SetValue(Nazwa, Wartosc)
        End Using
    End Sub
End Module

Public Module Module_JK_Licencja
    ''' <summary>No licence key exists, so the program is the demo version.</summary>
    Public _Czy_Wersja_Demo As Boolean = True
End Module

''' <summary>The connection to the Optima company database named "Optima" in the program's config file.</summary>
Public Module Module_JK_Tabele
    Private pFabryka As DbProviderFactory, pConnectionString As String

    ''' <summary>Sets the form's Tag True when the connection works; else tells the user why and sets it False.</summary>
    Public Sub Ustal_Connection(Forma As Form, Opcja_1 As Boolean, Moduly As String, Opcja_2 As Boolean)
        Try
            Dim u = ConfigurationManager.ConnectionStrings("Optima")
            If u Is Nothing Then Throw New ConfigurationErrorsException("brak połączenia ""Optima"" w pliku konfiguracyjnym programu.")
            pFabryka = DbProviderFactories.GetFactory(u.ProviderName)
            pConnectionString = u.ConnectionString
            Nowe_Polaczenie().Dispose()
            Forma.Tag = True
        Catch ex As Exception
            Blad("Brak połączenia z bazą Optimy:|" & ex.Message)
            Forma.Tag = False
        End Try
    End Sub

    Public Function Nowe_Polaczenie() As DbConnection
        Nowe_Polaczenie = pFabryka.CreateConnection
        Nowe_Polaczenie.ConnectionString = pConnectionString
        Nowe_Polaczenie.Open()
    End Function

    Public Function Nowy_Adapter(SQL As String, Polaczenie As DbConnection) As DbDataAdapter
        Nowy_Adapter = pFabryka.CreateDataAdapter
        Nowy_Adapter.SelectCommand = Polaczenie.CreateCommand
        Nowy_Adapter.SelectCommand.CommandText = SQL
    End Function

    ''' <summary>A warning that waits for OK.</summary>
    Friend Sub Blad(Tekst As String)
        JK_Komunikat(JK_Funkcje_Graficzne._Tlo.Ostrzezenie, JK_Funkcje_Graficzne._Ikona.Info48PX_VioletBulb, "", Tekst, "",
                     JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Funkcje_Graficzne._Button_Ikona.Brak, True, -1, DialogResult.OK, -1, "",
                     JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
    End Sub
End Module

''' <summary>The Optima login through its API.</summary>
Public Module JK_Module_Optima
    Public JK_OPT_Login As CDNBase.Login
    Private pAplikacja As CDNBase.Application

    ''' <summary>Logs in with the operator, password and company of the program's config file; True on success, else tells the user why.</summary>
    Public Function JK_CDN_Logowanie_OPT(Moduly As String, Opcja_1 As Object, Aplikacja As CDNBase.Application, ByRef Login As CDNBase.Login,
                                         Opcja_2 As Boolean, Opcja_3 As Object, Opcja_4 As Boolean) As Boolean
        Try
            With ConfigurationManager.AppSettings
                Login = Aplikacja.Login(.Item("Optima_Operator"), .Item("Optima_Haslo"), .Item("Optima_Firma"), Moduly)
            End With
            pAplikacja = Aplikacja
            Return True
        Catch ex As Exception
            Blad("Logowanie do Optimy nie powiodło się:|" & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>Logs out the given Application, or the last one logged in.</summary>
    Public Sub Wylogowanie(Aplikacja As CDNBase.Application, Opcja As Boolean)
        If Aplikacja Is Nothing Then Aplikacja = pAplikacja
        If Aplikacja IsNot Nothing Then Aplikacja.Logout()
        pAplikacja = Nothing
    End Sub
End Module

Public Module JK_Funkcje_Graficzne
    Public Enum _Tlo
        Informacja
        Ostrzezenie
    End Enum
    Public Enum _Ikona
        Info48PX_VioletBulb
    End Enum
    Public Enum _Button_Ikona
        Brak
        OK
    End Enum
End Module

Public Module Module_Komunikat
    ''' <summary>A message window with an OK button: "|" breaks the line; it closes itself after Sekundy seconds when they are more than 0.</summary>
    Public Function JK_Komunikat(Tlo As JK_Funkcje_Graficzne._Tlo, Ikona As JK_Funkcje_Graficzne._Ikona, Tytul As String, Tekst As String,
                                 Tekst_Przycisku_1 As String, Ikona_Przycisku_1 As JK_Funkcje_Graficzne._Button_Ikona,
                                 Tekst_Przycisku_2 As String, Ikona_Przycisku_2 As JK_Funkcje_Graficzne._Button_Ikona,
                                 Opcja_1 As Boolean, Opcja_2 As Integer, Wynik_Domyslny As DialogResult, Sekundy As Integer,
                                 Tekst_Przycisku_3 As String, Ikona_Przycisku_3 As JK_Funkcje_Graficzne._Button_Ikona, Wlasciciel As Form) As DialogResult
        Using okno As New Form_Komunikat With {.Text = If(Tytul = "", Nazwa_Programu, Tytul),
                                              .BackColor = If(Tlo = JK_Funkcje_Graficzne._Tlo.Ostrzezenie, Color.LightGoldenrodYellow, Color.AliceBlue)}
            okno.Tekst.Text = Tekst.Replace("|", vbCrLf)
            If Sekundy > 0 Then
                Dim zegar As New Timer With {.Interval = Sekundy * 1000, .Enabled = True}
                AddHandler zegar.Tick, Sub()
                                           zegar.Dispose()
                                           okno.DialogResult = Wynik_Domyslny
                                       End Sub
            End If
            Return okno.ShowDialog(Wlasciciel)
        End Using
    End Function
End Module

Public Class Form_Komunikat
    Inherits Form
    Public ReadOnly Tekst As New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter}

    Public Sub New()
        ClientSize = New Size(420, 180)
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterScreen
        Dim przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        przyciski.Controls.Add(New Button With {.Text = "OK", .DialogResult = DialogResult.OK})
        ' The icon's place: a blank placeholder.
        Controls.AddRange({Tekst, New Panel With {.Dock = DockStyle.Left, .Width = 56}, przyciski})
    End Sub
End Class
