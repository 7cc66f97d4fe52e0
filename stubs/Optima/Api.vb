' STAND-IN for Comarch ERP Optima's COM API (CDNBase, CDNHlmn, CDNTwrb1), with only the members
' that JK_WZ_PW and its library call. It reads and writes the company database of the program's
' Optima connection (PostgreSQL through the provider in Dostawca_Sql.vb). Signing in checks nothing.
Namespace CDNBase

    Public Class Application
        Private pLogin As Login

        ''' <summary>Signs in to a company: the name of a connection in the program's config file.</summary>
        Public Function Login(Operator_Nazwa As String, Haslo As String, Firma As String, Moduly As String) As Login
            ' Operator_Nazwa, Haslo and Moduly are ignored, and Firma is only the name of a config
            ' connection string. Optima instead checks the operator and password against its own
            ' configuration.
            Dim ustawienia = ConfigurationManager.ConnectionStrings(Firma)
            If ustawienia Is Nothing Then Throw New ArgumentException("Nie ma firmy """ & Firma & """.")
            pLogin = New Login With {.Ustawienia = ustawienia}
            Return pLogin
        End Function

        ''' <summary>Ends the login and its sessions.</summary>
        Public Sub Logout()
            If pLogin Is Nothing Then Exit Sub
            pLogin.Ustawienia = Nothing
            For Each sesja In pLogin.Sesje
                sesja.Polaczenie.Dispose()
            Next
            pLogin = Nothing
        End Sub
    End Class

    Public Class Login
        Friend Ustawienia As ConnectionStringSettings
        Friend ReadOnly Sesje As New List(Of AdoSessionClass)

        Public Function CreateSession() As AdoSessionClass
            If Ustawienia Is Nothing Then Throw New InvalidOperationException("Operator jest wylogowany.")
            CreateSession = New AdoSessionClass(Ustawienia)
            Sesje.Add(CreateSession)
        End Function
    End Class

    ''' <summary>A session: the objects it made or loaded, written by Save in one transaction.</summary>
    Public Class AdoSessionClass
        Friend ReadOnly Polaczenie As DbConnection
        Friend ReadOnly Dokumenty As New List(Of CDNHlmn.DokumentHaMag)

        Friend Sub New(ustawienia As ConnectionStringSettings)
            Polaczenie = DbProviderFactories.GetFactory(ustawienia.ProviderName).CreateConnection
            Polaczenie.ConnectionString = ustawienia.ConnectionString
            Polaczenie.Open()
        End Sub

        Public Function CreateObject(Nazwa As String) As Object
            Select Case Nazwa
                Case "CDN.DokumentyHaMag" : Return New CDNHlmn.DokumentyHaMag(Me)
                Case "CDN.Kontrahenci" : Return New Kolekcja(Of CDNHlmn.Kontrahent)(Me, "cdn.kontrahenci", Function(r) New CDNHlmn.Kontrahent With {.ID = r("knt_kntid"), .Nazwa1 = r("knt_nazwa1")})
                Case "CDN.Towary" : Return New Kolekcja(Of CDNTwrb1.Towar)(Me, "cdn.towary", Function(r) New CDNTwrb1.Towar With {.ID = r("twr_twrid"), .Kod = r("twr_kod"), .Nazwa = r("twr_nazwa"), .JM = r("twr_jm")})
                Case "CDN.DefAtrybuty" : Return New Kolekcja(Of CDNTwrb1.DefAtrybutClass)(Me, "cdn.defatrybuty", Function(r) New CDNTwrb1.DefAtrybutClass With {.ID = r("dea_deaid"), .Kod = r("dea_kod")})
            End Select
            Throw New ArgumentException("Nieznany obiekt " & Nazwa)
        End Function

        ''' <summary>
        ''' Only documents made or loaded in this session are written. For a loaded, already saved
        ''' document only its new attributes reach the database; changed header fields do not,
        ''' unlike Optima, whose Save writes changes to loaded objects.
        ''' </summary>
        Public Sub Save()
            Using transakcja = Polaczenie.BeginTransaction
                For Each d In Dokumenty
                    d.Zapisz()
                Next
                transakcja.Commit()
            End Using
        End Sub

        ''' <summary>Runs SQL with its values as parameters @p0, @p1, …</summary>
        Friend Function Czytaj(sql As String, ParamArray wartosci() As Object) As DataTable
            Using polecenie = Polaczenie.CreateCommand
                polecenie.CommandText = sql
                For i = 0 To wartosci.Length - 1
                    Dim p = polecenie.CreateParameter
                    p.ParameterName = "p" & i
                    p.Value = If(wartosci(i), DBNull.Value)
                    polecenie.Parameters.Add(p)
                Next
                Dim tabela As New DataTable
                tabela.Load(polecenie.ExecuteReader)
                Return tabela
            End Using
        End Function

        ''' <summary>The one row of a table that the filter (SQL, as the caller gives it) names.</summary>
        Friend Function Wiersz(tabela As String, filtr As String, ParamArray wartosci() As Object) As DataRow
            Dim t = Czytaj("SELECT * FROM " & tabela & " WHERE " & filtr, wartosci)
            If t.Rows.Count = 0 Then Throw New ArgumentException("Nie znaleziono w " & tabela & ": " & filtr)
            Return t.Rows(0)
        End Function
    End Class

    Public Class Kolekcja(Of T)
        Private ReadOnly Sesja As AdoSessionClass, Tabela As String, Utworz As Func(Of DataRow, T)

        Friend Sub New(sesja As AdoSessionClass, tabela As String, utworz As Func(Of DataRow, T))
            Me.Sesja = sesja : Me.Tabela = tabela : Me.Utworz = utworz
        End Sub

        Public Function Item(Filtr As String) As T
            Return Utworz(Sesja.Wiersz(Tabela, Filtr))
        End Function
    End Class

End Namespace

Namespace CDNTwrb1

    Public Class Towar
        Public ID As Integer, Kod As String, Nazwa As String, JM As String
    End Class

    Public Class DefAtrybutClass
        Public ID As Integer, Kod As String
    End Class

    Public Class DokAtrybutClass
        Public DeAID As Integer, Kod As String, Wartosc As String
        Friend Zapisany As Boolean
    End Class

End Namespace

Namespace CDNHlmn

    Public Class Kontrahent
        Public ID As Integer, Nazwa1 As String
    End Class

    Public Class DokumentyHaMag
        Private ReadOnly Sesja As CDNBase.AdoSessionClass

        Friend Sub New(sesja As CDNBase.AdoSessionClass)
            Me.Sesja = sesja
        End Sub

        ''' <summary>Loads the document that the SQL filter names.</summary>
        Public Function Item(Filtr As String) As DokumentHaMag
            Dim r = Sesja.Wiersz("cdn.tranag", Filtr)
            Dim d As New DokumentHaMag(Sesja) With {.ID = r("trn_trnid"), .Rodzaj = r("trn_rodzaj"), .TypDokumentu = r("trn_typdokumentu"),
                .NumerPelny = r("trn_numerpelny"), .DataDok = r("trn_datadok"), .DataSprzedazy = r("trn_datasprzedazy"), .DataWys = r("trn_datawys"),
                .MagazynZrodlowyID = r("trn_magzrdid"), .PodID = r("trn_podid"), .PodNazwa1 = r("trn_podnazwa1"), .Bufor = r("trn_bufor")}
            Sesja.Dokumenty.Add(d)
            Return d
        End Function

        Public Function AddNew() As DokumentHaMag
            Dim d As New DokumentHaMag(Sesja) With {.DataDok = Today, .DataSprzedazy = Today, .DataWys = Today}
            Sesja.Dokumenty.Add(d)
            Return d
        End Function
    End Class

    Public Class DokumentHaMag
        Friend ReadOnly Sesja As CDNBase.AdoSessionClass
        ''' <summary>TrN_TrNID; 0 until the document is saved.</summary>
        Public ID As Integer
        Public Rodzaj, TypDokumentu, TypSubElementu, BlokadaSprawdzaniaStanow, Bufor, MagazynZrodlowyID, PodID As Integer
        Public DataSprzedazy, DataWys, DataDok As Date
        Public NumerPelny As String = "", PodNazwa1 As String = ""
        Public ReadOnly Elementy As ElementyHaMag, Atrybuty As New DokAtrybuty

        Friend Sub New(sesja As CDNBase.AdoSessionClass)
            Me.Sesja = sesja
            Elementy = New ElementyHaMag(Me)
        End Sub

        Public WriteOnly Property Podmiot As Kontrahent
            Set(value As Kontrahent)
                PodID = value.ID
                PodNazwa1 = value.Nazwa1
            End Set
        End Property

        ''' <summary>A new document: header with its next number, elements, deliveries and features. Then the attributes not yet written.</summary>
        Friend Sub Zapisz()
            If ID = 0 Then
                ' Only document type 303 can be saved here. It is numbered PW/n/year, where n is
                ' the highest number of that type and year plus 1, so the first one in a year is
                ' PW/1/year. Optima numbers documents by their numbering schemes and saves other
                ' types too.
                If TypDokumentu <> 303 Then Throw New NotSupportedException("Typ dokumentu " & TypDokumentu)
                Dim rok = DataDok.Year.ToString
                Dim nr = Sesja.Czytaj("SELECT coalesce(max(split_part(trn_numerpelny, '/', 2)::int), 0) + 1 FROM cdn.tranag WHERE trn_typdokumentu = @p0 AND split_part(trn_numerpelny, '/', 3) = @p1", TypDokumentu, rok).Rows(0)(0)
                Dim numer = "PW/" & nr & "/" & rok
                ID = Sesja.Czytaj("INSERT INTO cdn.tranag (trn_typdokumentu, trn_rodzaj, trn_numerpelny, trn_datadok, trn_datasprzedazy, trn_datawys, trn_magzrdid, trn_podid, trn_podnazwa1, trn_bufor) " &
                                  "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9) RETURNING trn_trnid",
                                  TypDokumentu, Rodzaj, numer, DataDok, DataSprzedazy, DataWys, MagazynZrodlowyID, PodID, PodNazwa1, Bufor).Rows(0)(0)
                NumerPelny = numer
                Elementy.Zapisz(ID)
            End If
            For Each a In Atrybuty.Lista.Where(Function(x) Not x.Zapisany)
                Sesja.Czytaj("INSERT INTO cdn.dokatrybuty (dat_trnid, dat_deaid, dat_kod, dat_wartosctxt) VALUES (@p0, @p1, @p2, @p3)", ID, a.DeAID, a.Kod, a.Wartosc)
                a.Zapisany = True
            Next
        End Sub
    End Class

    Public Class DokAtrybuty
        Friend ReadOnly Lista As New List(Of CDNTwrb1.DokAtrybutClass)

        Public Function AddNew() As CDNTwrb1.DokAtrybutClass
            AddNew = New CDNTwrb1.DokAtrybutClass
            Lista.Add(AddNew)
        End Function
    End Class

    Public Class ElementyHaMag
        Private ReadOnly Dokument As DokumentHaMag
        Private ReadOnly Nowe As New List(Of ElementHaMag)

        Friend Sub New(dokument As DokumentHaMag)
            Me.Dokument = dokument
        End Sub

        ''' <summary>The saved element of this document that the SQL filter names, with its deliveries.</summary>
        Default Public ReadOnly Property Item(Filtr As String) As ElementHaMag
            Get
                Dim s = Dokument.Sesja
                Dim r = s.Wiersz("cdn.traelem", "tre_trnid = @p0 AND (" & Filtr & ")", Dokument.ID)
                Dim e As New ElementHaMag With {.TowarID = r("tre_twrid"), .TowarKod = r("tre_twrkod"), .TowarNazwa = r("tre_twrnazwa"),
                    .TowarOpis = r("tre_twropis"), .JM = r("tre_jm"), .CenaWWD = r("tre_cenawwd"), .CenaT = r("tre_cenawwd")}
                For Each d As DataRow In s.Czytaj("SELECT * FROM cdn.traselem LEFT JOIN cdn.traselemcechy ON tsc_trsid = trs_trsid WHERE trs_treid = @p0 ORDER BY trs_trsid", r("tre_treid")).Rows
                    e.WyborDostaw = d("trs_wybordostaw")
                    Dim dostawa = e.Dostawy.AddNew
                    dostawa.Ilosc = d("trs_ilosc")
                    For n = 1 To 10
                        If IsDBNull(d("tsc_cecha" & n & "_kod")) Then Continue For
                        For Each pole In {"_Kod", "_Wartosc", "_Format"}
                            CallByName(dostawa, "Cecha" & n & pole, CallType.Let, d("tsc_cecha" & n & pole))
                        Next
                    Next
                Next
                Return e
            End Get
        End Property

        Public Function AddNew() As ElementHaMag
            AddNew = New ElementHaMag
            Nowe.Add(AddNew)
        End Function

        Friend Sub Zapisz(TrnID As Integer)
            Dim s = Dokument.Sesja
            For lp = 1 To Nowe.Count
                Dim e = Nowe(lp - 1)
                Dim TreID = s.Czytaj("INSERT INTO cdn.traelem (tre_trnid, tre_lp, tre_twrid, tre_twrkod, tre_twrnazwa, tre_twropis, tre_jm, tre_iloscjm, tre_cenawwd) " &
                                     "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8) RETURNING tre_treid",
                                     TrnID, lp, e.TowarID, e.TowarKod, e.TowarNazwa, e.TowarOpis, e.JM, e.Dostawy.Lista.Sum(Function(d) d.Ilosc), e.CenaT).Rows(0)(0)
                For Each d In e.Dostawy.Lista
                    Dim TrsID = s.Czytaj("INSERT INTO cdn.traselem (trs_treid, trs_ilosc, trs_wybordostaw) VALUES (@p0, @p1, @p2) RETURNING trs_trsid", TreID, d.Ilosc, e.WyborDostaw).Rows(0)(0)
                    Dim kolumny = "tsc_trsid", wartosci = "@p0", p As New List(Of Object) From {TrsID}
                    For n = 1 To 10
                        Dim kod As String = CallByName(d, "Cecha" & n & "_Kod", CallType.Get)
                        If kod.Trim = "" Then Continue For
                        kolumny &= String.Format(", tsc_cecha{0}_kod, tsc_cecha{0}_wartosc, tsc_cecha{0}_format, tsc_cecha{0}_deaid", n)
                        wartosci &= String.Format(", @p{0}, @p{1}, @p{2}, (SELECT min(dea_deaid) FROM cdn.defatrybuty WHERE dea_kod = @p{0})", p.Count, p.Count + 1, p.Count + 2)
                        p.AddRange({kod, CallByName(d, "Cecha" & n & "_Wartosc", CallType.Get), CallByName(d, "Cecha" & n & "_Format", CallType.Get)})
                    Next
                    If p.Count > 1 Then s.Czytaj("INSERT INTO cdn.traselemcechy (" & kolumny & ") VALUES (" & wartosci & ")", p.ToArray)
                Next
            Next
        End Sub
    End Class

    Public Class ElementHaMag
        Public TowarID, WyborDostaw As Integer
        Public TowarKod As String = "", TowarNazwa As String = "", TowarOpis As String = "", JM As String = ""
        Public CenaWWD, CenaT As Decimal
        Public ReadOnly Dostawy As New DostawyElem

        Public WriteOnly Property Towar As CDNTwrb1.Towar
            Set(value As CDNTwrb1.Towar)
                TowarID = value.ID : TowarKod = value.Kod : TowarNazwa = value.Nazwa : JM = value.JM
            End Set
        End Property

        ''' <summary>Optima assigns the element's deliveries from stock here; the stand-in keeps no stock and assigns none.</summary>
        Public Sub UstawDostawy()
        End Sub

        ''' <summary>Removes all the element's deliveries.</summary>
        Public Sub UsunDostawy()
            Dostawy.Lista.Clear()
        End Sub
    End Class

    Public Class DostawyElem
        Friend ReadOnly Lista As New List(Of DostawaElem)

        Public ReadOnly Property Count As Integer
            Get
                Return Lista.Count
            End Get
        End Property

        Public Function Item(Indeks As Integer) As DostawaElem
            Return Lista(Indeks)
        End Function

        Public Function AddNew() As DostawaElem
            AddNew = New DostawaElem
            Lista.Add(AddNew)
        End Function
    End Class

    ''' <summary>A delivery of an element: its quantity and features 1–10; a slot without a feature is empty text.</summary>
    Public Class DostawaElem
        Public Ilosc As Decimal
        Public Cecha1_Kod As String = "", Cecha2_Kod As String = "", Cecha3_Kod As String = "", Cecha4_Kod As String = "", Cecha5_Kod As String = "",
               Cecha6_Kod As String = "", Cecha7_Kod As String = "", Cecha8_Kod As String = "", Cecha9_Kod As String = "", Cecha10_Kod As String = ""
        Public Cecha1_Wartosc As String = "", Cecha2_Wartosc As String = "", Cecha3_Wartosc As String = "", Cecha4_Wartosc As String = "", Cecha5_Wartosc As String = "",
               Cecha6_Wartosc As String = "", Cecha7_Wartosc As String = "", Cecha8_Wartosc As String = "", Cecha9_Wartosc As String = "", Cecha10_Wartosc As String = ""
        Public Cecha1_Format, Cecha2_Format, Cecha3_Format, Cecha4_Format, Cecha5_Format, Cecha6_Format, Cecha7_Format, Cecha8_Format, Cecha9_Format, Cecha10_Format As Integer
    End Class

End Namespace
