Imports JK_Bibliotekax_4

''' <summary>
''' Main window with two grids. DGV_DOK lists WZ documents and DGV lists the items and deliveries of
''' the chosen WZ. Ticked items are turned into one new document, and both documents are then linked
''' through a document attribute.
''' </summary>
Public Class Form1
    Private _Application As New CDNBase.Application
    ''' <summary>
    ''' Column definitions for the item grid DGV, filled in Form1_Load and handed to the JKDGV
    ''' constructor. Each definition pairs an SQL select expression and alias with display settings.
    ''' Cells are later read by the names Tre_TreID in Button_Zapisz_Click and Trn_TrnID in
    ''' DGV_DOK_SelectionChanged, and those names match both the header text and the alias of their
    ''' definitions, so renaming either side breaks those reads.
    ''' </summary>
    Private pKolumny As New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class
    ''' <summary>
    ''' Column definitions for the document grid DGV_DOK. After the grid is built, this same
    ''' collection is also used to change the PW column through Zmien_Parametry_Kolumny, so it has
    ''' to stay the collection that was passed to JKDGV_Dok.
    ''' </summary>
    Private pKolumny_Dok As New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class
    ''' <summary>
    ''' Both wrappers are created only in Form1_Load and stay Nothing until then.
    ''' DGV_DOK_SelectionChanged uses JKDGV, and the _load guard keeps it from reaching the wrapper
    ''' before the wrapper exists.
    ''' </summary>
    Public JKDGV, JKDGV_Dok As JK_Bibliotekax_4.JKDGV_Class

    ''' <summary>
    ''' True while Load is running. SelectionChanged ignores events during that time.
    ''' </summary>
    Private _load As Boolean = True
    ''' <summary>
    ''' Gets a new GUID string on every load, so each run of the form carries a distinct value.
    ''' </summary>
    Private AppGuidKey As String = ""
    ''' <summary>
    ''' -1 means no WZ is chosen. No item has that TrnID, so the item grid stays empty.
    ''' </summary>
    Private Current_WZ_TrnID As Integer = -1
    ''' <summary>
    ''' The raw command line. Any non-blank value switches the form to single-WZ mode.
    ''' </summary>
    Private Parameters As String = ""
    ''' <summary>
    ''' Runs before Form1_Load. The settings registered here must exist by the time Load reads two
    ''' of them by caption: the attribute ID for the PW column and the SQL filter for the document
    ''' list. The save handler later reads the other five. The connection is set up last, and its
    ''' result is checked through Tag before the form can load at all.
    ''' </summary>
    Sub New()
        ' Ta wywołanie jest wymagane przez projektanta.
        InitializeComponent()

        ' Each setting is registered here with its default value, and later code reads it back
        ' through Rejestr_Odczytaj by this exact caption text. The caption works as the key, so
        ' renaming one here without renaming every reader makes the readers miss it.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Filtr SQL (where) ograniczający wyświetlanie list dokumentów", " trn_numerpelny like 'wz/%' ")
        ' A two-way switch. Button_Zapisz_Click trims it, upper-cases it and compares it with
        ' "dokumentu WZ". With the default, the PW keeps the WZ source warehouse. With "ID
        ' magazynu docelowego dla PW", or any other text, the numeric warehouse setting below is
        ' used.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Magazyn PW na podstawie", "dokumentu WZ", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przełącznik, {"dokumentu WZ", "ID magazynu docelowego dla PW"})
        ' Compared trimmed but case-sensitive with "na podstawie dokumentu WZ" when the PW is
        ' built. For example, "Na podstawie dokumentu WZ" with a capital N does not match, so the
        ' PW would get the contractor with Knt_KntID 1 instead of the WZ contractor.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Kontrahent PW", "na podstawie dokumentu WZ", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przełącznik, {"na podstawie dokumentu WZ", "NIEOKREŚLONY"})
        ' Free text, default "1". It becomes the PW source warehouse ID only when the switch above
        ' is not on "dokumentu WZ". The save handler still converts it to Integer on every run.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "ID magazynu docelowego dla PW", "1")
        ' The save handler upper-cases this value and compares it with "TAK". The default "Tak"
        ' gives Bufor = 1, "Nie" gives 0. The result is assigned to the PW just before its first
        ' save.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Czy pozostawić dokument w buforze", "Tak", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przełącznik, {"Tak", "Nie"})
        ' Compared upper-cased with "CENA Z WARTOŚCIĄ 0". The default makes every PW item price 0.
        ' "cena z wartością z WZ", or any other text, copies each WZ item's CenaWWD instead.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "Cenę na dokumencie ustawić jako", "cena z wartością 0", "", JK_Bibliotekax_4.JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przełącznik, {"cena z wartością 0", "cena z wartością z WZ"})
        ' Read in two places that must agree. Load pastes the trimmed text into the PW column
        ' subquery as DAt_DeAId, and Button_Zapisz_Click converts it to Integer to look up the
        ' attribute definition it writes. With "7", for example, the list shows DokAtrybuty rows
        ' with DAt_DeAId = 7, and the save writes attributes of definition 7.
        JK_Bibliotekax_4.JK_Module1.MyApp_Par_Dodatkowe.AddNew(False, "ID atrybutu dla infomacji o powiązanych dokumentach", "1")

        JK_Bibliotekax_4.JK_Module1._Bledy_Do_Logu = True

        ' The connection is set up in the constructor, before any grid query is built in Load.
        JK_Bibliotekax_4.Module_JK_Tabele.Ustal_Connection(Me, True, "KB;KP", True)

        ' After the connection setup, End terminates the whole process when Tag equals False, and
        ' Form1_Load never runs.
        If Tag = False Then End
    End Sub


    ''' <summary>
    ''' Parses the command line first, because the item grid's where clause is built from
    ''' Current_WZ_TrnID when JKDGV is constructed. With no argument that clause is " Tre_TrnID =
    ''' -1" and the grid starts empty. The item grid is built next, then the document list, and in
    ''' command-line mode the label is filled from the list. _load is cleared last.
    ''' </summary>
    Private Sub Form1_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.SS_Dolny.Visible = True
        Me.SS_Gorny.Visible = True

        JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo

        ' Command() returns only the argument part of the command line, as one string. Started
        ' with "1234", Parameters is "1234". Started with "12 34", the whole string is later used
        ' as the ID and the Integer conversion below fails.
        Parameters = Command()
        '============================================================================================================================================================
        SplitContainer1.Panel1MinSize = 50
        SplitContainer1.Panel2MinSize = 50

        ' An empty branch means list mode: both grids stay visible, and Current_WZ_TrnID keeps -1
        ' until a document row is selected.
        If Parameters.Trim = "" Then
        Else
            ' With a TrnID given, the document list is hidden and only the items of that WZ are
            ' shown.
            SplitContainer1.Panel1Collapsed = True
            ' The command-line argument is taken as the TrnID of one WZ and converted to Integer
            ' implicitly. Non-numeric text throws here.
            Current_WZ_TrnID = Parameters
        End If

        ' Lets the form finish painting before the long grid setup below.
        Application.DoEvents()
        '--------------------------------------------------------------------------------------------------------------------------------------------------------------


        AppGuidKey = System.Guid.NewGuid.ToString

        ' Holds the FROM clause for the item grid. The inner join to TraSElem gives one row per
        ' delivery sub-element, and the left join to TraSElemCechy keeps deliveries that have no
        ' feature row.
        Dim SQL_Tabele_From As String

        '-------------------------------------------------------------------------
        '--- Konfiguracja kolumn DGV 
        '-------------------------------------------------------------------------
        With pKolumny
            ' Hidden key of the WZ item. Button_Zapisz_Click deduplicates ticked rows by reading
            ' this cell by name, so the column must stay in the list even though the user never
            ' sees it.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Tre_TreID",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = True,
                    .SQL_DataColumn_Select = "Tre_TreID",
                    .SQL_DataColumn_Alias = "Tre_TreID"})

            ' The visible item position on the WZ. Several delivery rows of one item repeat the
            ' same number.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleCenter,
                    .DGV_ColumnHeaderText = "WZ lp.",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "Pozycja Lp. na dokumencie WZ",
                    .DGV_WrapMode = False,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = True,
                    .SQL_DataColumn_Select = "TrE_Lp",
                    .SQL_DataColumn_Alias = "TrE_Lp"})

            ' The WZ header ID of each item row. The item grid's where clause compares this column
            ' with Current_WZ_TrnID.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Tre_TrNID",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = True,
                    .SQL_DataColumn_Select = "Tre_TrNID",
                    .SQL_DataColumn_Alias = "Tre_TrNID"})

            ' Goods ID kept in the grid only for reference. The PW goods are taken from the WZ
            ' object re-read in Button_Zapisz_Click, not from this cell.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Tre_TwrID",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = True,
                    .SQL_DataColumn_Select = "Tre_TwrID",
                    .SQL_DataColumn_Alias = "Tre_TwrID"})

            ' The delivery sub-element ID differs on each row of the same item. This is why one WZ
            ' item can appear in several rows of the grid.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Trs_TrSIdDost",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = False,
                    .SQL_DataColumn_Select = "Trs_TrSIdDost",
                    .SQL_DataColumn_Alias = "Trs_TrSIdDost"})

            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "TrS_WyborDostaw",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = True,
                    .SQL_DataColumn_Select = "TrS_WyborDostaw",
                    .SQL_DataColumn_Alias = "TrS_WyborDostaw"})

            ' The goods code, name, description and unit below are item-level values, so they
            ' repeat on every delivery row of the same item.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Kod towaru",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "Tre_TwrKod",
                    .SQL_DataColumn_Alias = "Tre_TwrKod"})

            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Nazwa towaru",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "Tre_TwrNazwa",
                    .SQL_DataColumn_Alias = "Tre_TwrNazwa"})

            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Opis towaru",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrE_TwrOpis",
                    .SQL_DataColumn_Alias = "TrE_TwrOpis"})


            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleCenter,
                    .DGV_ColumnHeaderText = "JM",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrE_Jm",
                    .SQL_DataColumn_Alias = "TrE_Jm"})

            ' Item-level quantity, repeated on each delivery row. For example, an item of 10
            ' issued from two lots of 6 and 4 shows two rows, both with Ilość 10, and with 6 and 4
            ' in the next column.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleRight,
                    .DGV_ColumnHeaderText = "Ilość",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Display_Format = "# ### ##0.00",
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "Tre_IloscJM",
                    .SQL_DataColumn_Alias = "Tre_IloscJM"})

            ' Per-delivery quantity from TraSElem. This is the value that the save copies, per
            ' delivery, into the PW deliveries.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleRight,
                    .DGV_ColumnHeaderText = "Ilość wg cechy",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Display_Format = "# ### ##0.00",
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrS_Ilosc",
                    .SQL_DataColumn_Alias = "TrS_Ilosc"})

            ' Hidden by default. The PW price is taken from the WZ object's CenaWWD, or is set to
            ' 0, and never from this cell.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleRight,
                    .DGV_ColumnHeaderText = "Cena",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Display_Format = "# ### ##0.00",
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrE_CenaWWD",
                    .SQL_DataColumn_Alias = "TrE_CenaWWD"})

            ' Ten feature columns are added, and only the first three are visible by default.
            ' Feature number 3, for example, reads TsC_Cecha3_* and gets the alias "Cecha_03".
            ' Format "#0" gives no padding and "00" pads to two digits.
            For id = 1 To 10
                ' For feature id = 2, for example, the expression tests TsC_Cecha2_Format = 4.
                ' When it matches, it shows TsC_Cecha2_Kod, a CR LF line break, and
                ' cdn.AtrybutDateTimeValue of the value cast to int. Otherwise it shows the code,
                ' a line break and the raw value. A delivery with no TraSElemCechy row gets NULLs
                ' from the left join, so the CASE falls to its ELSE branch.
                .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Cecha " & id,
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = id <= 3,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "select case when  TsC_Cecha" & Format(id, "#0") & "_Format = 4 then TsC_Cecha" & Format(id, "#0") & "_Kod + CHAR(13) + CHAR(10) +  cdn.AtrybutDateTimeValue( cast( TsC_Cecha" & Format(id, "#0") & "_Wartosc as int) )  else TsC_Cecha" & Format(id, "#0") & "_Kod + CHAR(13) + CHAR(10) + TsC_Cecha" & Format(id, "#0") & "_Wartosc end ",
                    .SQL_DataColumn_Alias = "Cecha_" & Format(id, "00")})

                ' Hidden companion column holding the attribute definition ID of the same feature
                ' slot. For id 3 its alias is "Cecha_03_DeAId", next to "Cecha_03".
                .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Cecha" & id & "_DeAId",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = True,
                    .SQL_DataColumn_Select = "TsC_Cecha" & Format(id, "#0") & "_DeAId",
                    .SQL_DataColumn_Alias = "Cecha_" & Format(id, "00") & "_DeAId"})
            Next

        End With
        '-------------------------------------------------------------------------
        '--- przygotowanie frazu SQL
        '-------------------------------------------------------------------------
        SQL_Tabele_From = " CDN.TraElem INNER JOIN CDN.TraSElem ON CDN.TraElem.TrE_TrEID = CDN.TraSElem.TrS_TrEId LEFT OUTER JOIN CDN.TraSElemCechy ON CDN.TraSElem.TrS_TrSID = CDN.TraSElemCechy.TsC_TrSID "
        '-------------------------------------------------------------------------
        JKDGV = New JK_Bibliotekax_4.JKDGV_Class(DGV, pKolumny, New CheckBox With {.Name = "CheckBox_EditOnGrid", .Checked = False},
                                                        Nothing, Nothing, Nothing,
                                                        New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True},
                                                        Button_Odswiez,
                                                        True,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing,
                                                        JK_Bibliotekax_4.JKDGV_Class.DataSource_Type_Enum.DataGridView,
                                                        Nothing,
                                                        SQL_Tabele_From,
                                                        " Tre_TrnID = " & Current_WZ_TrnID,
                                                        "", False, -1, Nothing, Nothing)
        ' Button_Zapisz is handed to the item grid wrapper here. Within the shown handlers the
        ' button is only ever set to disabled.
        With JKDGV
            .Dodaj_Control_Do_EnabledAfterCheck(Me.Button_Zapisz)
            ' The five hidden menu entries are the same five that are hidden on the document grid
            ' below, so neither grid offers its delete, add, copy or edit commands.
            .Ukryj_Menu("TSMI_Cells_Usun")
            .Ukryj_Menu("TSMI_Cells_UsunZaznaczone")
            .Ukryj_Menu("TSMI_Cells_Dodaj")
            .Ukryj_Menu("TSMI_Cells_DodajKopie")
            .Ukryj_Menu("TSMI_Cells_Edytuj")
            ' First load of the item grid. In list mode the where clause still holds -1, so no
            ' rows come back until a WZ is selected.
            .Odswiez_DGV(True, Nothing, False)
        End With


        '-------------------------------------------------------------------------
        '--- Konfiguracja kolumn DGV_DOK 
        '-------------------------------------------------------------------------
        With pKolumny_Dok
            ' A correlated subquery runs once per document row. It returns the first
            ' DAt_WartoscTxt of the configured attribute on that document, and isnull turns a
            ' missing attribute into an empty string. After a PW is generated, the WZ carries the
            ' PW number under this attribute, and the list shows it here.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleCenter,
                    .DGV_ColumnHeaderText = "PW",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "isnull( (SELECT  top(1) DAt_WartoscTxt FROM CDN.DokAtrybuty WHERE (DAt_DeAId = " & JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("ID atrybutu dla infomacji o powiązanych dokumentach", False).ToString.Trim & ") AND DAt_TrNId = Trn_TrnID ),'') ",
                    .SQL_DataColumn_Typ_Danych = JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class.SQL_DataColumn_Typ_Danych_Enum.text,
                    .SQL_DataColumn_Alias = "PW"})

            ' Hidden document ID. DGV_DOK_SelectionChanged reads it by name, and the
            ' DataTable.Select in command-line mode filters on it, so it must stay in this list.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Trn_TrnID",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = False,
                    .SQL_DataColumn_Select = "Trn_TrnID",
                    .SQL_DataColumn_Alias = "Trn_TrnID"})

            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Kontrahent",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrN_PodNazwa1",
                    .SQL_DataColumn_Alias = "TrN_PodNazwa1"})

            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Numer pełny",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrN_NumerPelny",
                    .SQL_DataColumn_Alias = "TrN_NumerPelny"})

            ' The date is displayed as yyyy-MM-dd, for example 2024-03-05 in that layout, whatever
            ' the system culture.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleRight,
                    .DGV_ColumnHeaderText = "Data",
                    .DGV_Display_Format = "yyyy-MM-dd",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = False,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "TrN_DataDok",
                    .SQL_DataColumn_Alias = "TrN_DataDok"})

            ' A scalar subquery turns the source warehouse ID into its symbol. A document whose ID
            ' has no Magazyny row shows NULL here.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "Magazyn",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = True,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .SQL_DataColumn_Select = "( select Mag_Symbol from cdn.Magazyny where Mag_MagId = TrN_MagZrdId )",
                    .SQL_DataColumn_Alias = "Magazyn"})

            ' Hidden raw source warehouse ID. The save handler reads the warehouse from the WZ
            ' object instead, so this value is for display and filtering only.
            .AddNew(New JK_Bibliotekax_4.JKDGV_Class.Kolumny_Class.Kolumna_Class With {
                    .DGV_CellAlignment = DataGridViewContentAlignment.MiddleLeft,
                    .DGV_ColumnHeaderText = "TrN_MagZrdId",
                    .DGV_Display_Format = "",
                    .DGV_DomyslnieWidoczna = False,
                    .DGV_TylkoDoOdczytu = True,
                    .DGV_ToolTipText = "",
                    .DGV_WrapMode = True,
                    .DGV_Typ_Kolumny = JK_Bibliotekax_4.JKDGV_Class.DGV_Typ_Kolumny_Enum.Text,
                    .DGV_Zablokuj_Pokazanie_Kolumny = False,
                    .SQL_DataColumn_Select = "TrN_MagZrdId",
                    .SQL_DataColumn_Alias = "TrN_MagZrdId"})
        End With
        '-------------------------------------------------------------------------
        '--- przygotowanie frazu SQL
        '-------------------------------------------------------------------------
        JKDGV_Dok = New JK_Bibliotekax_4.JKDGV_Class(DGV_DOK, pKolumny_Dok, New CheckBox With {.Name = "CheckBox_EditOnGrid", .Checked = False},
                                                        Nothing, Nothing, Nothing,
                                                        New CheckBox With {.Name = "CheckBox_AutoSzukanie", .Checked = True},
                                                        Button_Odswiez,
                                                        True,
                                                        Nothing, Nothing, Nothing, Nothing, Nothing,
                                                        JK_Bibliotekax_4.JKDGV_Class.DataSource_Type_Enum.DataGridView,
                                                        Nothing,
                                                        "cdn.TraNag",
                                                        JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Filtr SQL (where) ograniczający wyświetlanie list dokumentów", False).ToString.Trim,
                                                        "", False, -1, Nothing, Nothing)

        ' The document list has no fixed filter. Its whole where clause is the configured setting,
        ' so with the default only TraNag rows whose full number matches 'wz/%' are listed. In
        ' command-line mode a TrnID outside this filter cannot be found further on.
        With JKDGV_Dok
            .Ukryj_Menu("TSMI_Cells_Usun")
            .Ukryj_Menu("TSMI_Cells_UsunZaznaczone")
            .Ukryj_Menu("TSMI_Cells_Dodaj")
            .Ukryj_Menu("TSMI_Cells_DodajKopie")
            .Ukryj_Menu("TSMI_Cells_Edytuj")

            .WierszSumowania_Ukryj()

            ' Only the "PW" column is changed here. Every other argument is Nothing.
            pKolumny_Dok.Zmien_Parametry_Kolumny(DGV_DOK, "PW", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, My.Resources.Resources.Puste_16x16, False, Nothing, Nothing)


            ' Loads the document list. SelectionChanged events raised during this load return at
            ' once, because _load is still True.
            .Odswiez_DGV(True, Nothing, False)
        End With

        ' Leaves no row selected after loading. In list mode the item grid therefore stays empty
        ' until the user picks a document.
        DGV_DOK.ClearSelection()

        ' In command-line mode the passed TrnID must be among the rows of the document list, which
        ' is limited by the SQL filter setting. Otherwise RowFiltered is empty and element 0
        ' throws.
        If Parameters.Trim = "" Then
        Else
            ' The item grid was already built with the passed TrnID in its where clause. This
            ' reloads it now that the document list has been filled.
            JKDGV.Odswiez_DGV(True, Nothing, False)
            ' The grid's DataSource is taken implicitly as a DataTable, which DataTable.Select
            ' needs on the next lines.
            Dim dzx As DataTable = DGV_DOK.DataSource
            ' The raw argument text is inserted into the DataTable filter, so it must be a plain
            ' number.
            Dim RowFilter As String = " Trn_TrnID = " & Parameters
            ' With Parameters "1234", the filter is " Trn_TrnID = 1234". Select returns every
            ' matching row of the loaded list, in an array.
            Dim RowFiltered As DataRow() = dzx.Select(RowFilter)
            ' Only the first match is used. Its full number is appended to the caption, for
            ' example "Pozycje dokumentu : " followed by the WZ number.
            Label1.Text = "Pozycje dokumentu : " & RowFiltered(0).Item("TrN_NumerPelny")
        End If

        ' The application does not pick up edits made directly in the ERP until the data is
        ' refreshed, which is why this reminder is shown on every start.
        JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Informacja, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Info48PX_VioletBulb,
                                                       "", "||Pamietaj!!!||aby po każdej zmienie wprowadzonej w bezpośrednio w Optimie|odświeżyć dane w aplikacji!!!", "",
                                                       JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak,
                                                       True, 123, DialogResult.OK, 5, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)

        ' Until this point SelectionChanged exits at once. Loading the grids therefore cannot
        ' overwrite Current_WZ_TrnID or the item grid filter.
        _load = False

        '=============================================================================
        oo()

    End Sub


    ''' <summary>
    ''' Builds one PW from the ticked WZ items. It copies dates, warehouse, contractor, price,
    ''' description and every delivery with its features 1 to 10, then links both documents through
    ''' the configured attribute.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As Object, e As EventArgs) Handles Button_Zapisz.Click
        ' A demo licence stops here, before any login or session is opened.
        If JK_Bibliotekax_4.Module_JK_Licencja._Czy_Wersja_Demo = True Then
            ' The message goes out with a -1 timeout argument, unlike the load reminder, which
            ' passes 5.
            JK_Bibliotekax_4.Module_Komunikat.JK_Komunikat(JK_Bibliotekax_4.JK_Funkcje_Graficzne._Tlo.Ostrzezenie, JK_Bibliotekax_4.JK_Funkcje_Graficzne._Ikona.Info48PX_VioletBulb,
                                                           "", "||Wersja demo nie generuje dokumentów!", "",
                                                           JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.OK, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak,
                                                           True, -1, DialogResult.OK, -1, "", JK_Bibliotekax_4.JK_Funkcje_Graficzne._Button_Ikona.Brak, Nothing)
            ' This exit comes before Button_Zapisz is disabled and before JK_Powiedz(True), so
            ' nothing has to be undone on the way out.
            Exit Sub
        End If
        '==========================================================================================

        Button_Zapisz.Enabled = False
        ' Paired with JK_Powiedz(False) at the end of the handler. That call runs after both a
        ' successful and a failed login, but not when an exception escapes before the inner Try,
        ' for example from the attribute ID conversion just below.
        JK_Powiedz(True)

        TS_ProgressBar.Visible = True
        TSL_Status.Visible = True
        ' The status strip text is set to "Zakonczono generowanie." again after the run. That only
        ' happens when the login succeeds.
        TSL_Status.Text = "Rozpoczynam generowanie danych..."

        ' Runs before any message of this run is added. The warning and error counts tested at the
        ' end in command-line mode are read only after the messages written from here on.
        Form_Status_Kasuj_Poprzedne_Statusy()

        ' The setting is converted to Integer implicitly. Non-numeric text throws here, before
        ' login and outside the Try block.
        Dim the_ID_atrybutu_dla_info_o_powiazanych_dokum As Integer = JK_Rejestry.Rejestr_Odczytaj("ID atrybutu dla infomacji o powiązanych dokumentach", False).ToString.Trim
        ' Trimmed but case-sensitive. Only the exact text "na podstawie dokumentu WZ" keeps the WZ
        ' contractor. Any other value, including a different capitalisation, sets the flag to
        ' True.
        Dim the_CzyKontrahentPW_Nieokreslony As Boolean = JK_Rejestry.Rejestr_Odczytaj("Kontrahent PW", False).ToString.Trim <> "na podstawie dokumentu WZ"
        '---------------------------------------------
        '===========================================================================
        Dim AppLOGIN_INSERT As CDNBase.Application

        ' A new Application object is created on every click and used only for this login.
        AppLOGIN_INSERT = New CDNBase.Application

        ' A separate Application object is used for this login. Both sessions below come from the
        ' login it creates. One session reads the WZ and the other builds the PW.
        If JK_Module_Optima.JK_CDN_Logowanie_OPT("KB;HA+", Nothing, AppLOGIN_INSERT, JK_Module_Optima.JK_OPT_Login, False, Nothing, False) Then
            '##############################################################################################3
            Try
                Dim pAppSession As CDNBase.AdoSessionClass
                ' The reading session. It loads the WZ, and it is saved last, at the end of the
                ' Try block, to store the new attribute added to the WZ.
                pAppSession = JK_Module_Optima.JK_OPT_Login.CreateSession
                With pAppSession

                    Dim DokumentyHaMag_OPT As CDNHlmn.DokumentyHaMag
                    Dim DokumentHaMag_OPT As CDNHlmn.DokumentHaMag
                    ' The WZ collection belongs to the reading session. The PW collection below
                    ' comes from the second session, so each document is saved through its own
                    ' session.
                    DokumentyHaMag_OPT = pAppSession.CreateObject("CDN.DokumentyHaMag")
                    With DokumentyHaMag_OPT

                        ' The WZ is loaded by the TrnID currently chosen in the list, or by the
                        ' one passed on the command line.
                        DokumentHaMag_OPT = DokumentyHaMag_OPT.Item("Trn_TrnID = " & Current_WZ_TrnID)
                        Dim Pozycja As CDNHlmn.ElementHaMag
                        ' Only "TAK", ignoring case, gives 1 (leave in buffer). Any other text
                        ' gives 0.
                        Dim the_ZostawićWBuforze As Integer = IIf(JK_Rejestry.Rejestr_Odczytaj("Czy pozostawić dokument w buforze", False).ToString.Trim.ToUpper = "TAK", 1, 0)
                        ' Both sides are upper-cased with the current culture. The stored default
                        ' "cena z wartością 0" becomes "CENA Z WARTOŚCIĄ 0" on both sides and
                        ' matches, which sets the flag to True.
                        Dim the_CenaZerowa As Boolean = JK_Rejestry.Rejestr_Odczytaj("Cenę na dokumencie ustawić jako", False).ToString.Trim.ToUpper = "cena z wartością 0".ToUpper

                        ' The warehouse ID setting is converted to Integer even when the WZ
                        ' warehouse is chosen, so it must be numeric in every case.
                        Dim the_Magazyn_PW_ID As Integer = JK_Rejestry.Rejestr_Odczytaj("ID magazynu docelowego dla PW", False).ToString.Trim
                        ' Any value other than "dokumentu WZ", ignoring case, makes the PW
                        ' warehouse come from the setting "ID magazynu docelowego dla PW".
                        Dim the_Magazyn_PW_naPodstawieWZ As Boolean = JK_Rejestry.Rejestr_Odczytaj("Magazyn PW na podstawie", False).ToString.Trim.ToUpper = "dokumentu WZ".ToUpper

                        '====================================================================================================
                        Form_Status_Dodaj_Opis_Debug("generowanie dokumentu PW...", False, "", False)
                        ' Logs which WZ TrnID the PW is built from. In list mode this is the row
                        ' last selected, and with no selection it is -1.
                        Form_Status_Dodaj_Opis_Debug(" dokument WZ TrnID: " & Current_WZ_TrnID, False, "", False)

                        Dim DokumentyHaMag_OPT_INSERT As CDNHlmn.DokumentyHaMag
                        Dim pAppSession_INSERT As CDNBase.AdoSessionClass
                        ' A second session from the same login. The PW is built and saved here
                        ' while the reading session keeps the WZ object and its pending attribute.
                        pAppSession_INSERT = JK_Module_Optima.JK_OPT_Login.CreateSession
                        DokumentyHaMag_OPT_INSERT = pAppSession_INSERT.CreateObject("CDN.DokumentyHaMag")

                        With DokumentyHaMag_OPT_INSERT
                            Dim doc_insert As CDNHlmn.DokumentHaMag
                            ' The new PW header. It is not stored until pAppSession_INSERT.Save
                            ' further down.
                            doc_insert = .AddNew

                            ' Rodzaj is TypDokumentu multiplied by 1000, here 303 * 1000 = 303000.
                            ' Keep both values in step if the type changes.
                            doc_insert.Rodzaj = 1000 * 303

                            ' Must stay in step with Rodzaj above. The sub-element type and the
                            ' stock-check flag are fixed values that do not depend on any setting.
                            doc_insert.TypDokumentu = 303
                            doc_insert.TypSubElementu = 2
                            doc_insert.BlokadaSprawdzaniaStanow = 1
                            ' The header starts with Bufor = 1 while its items and deliveries are
                            ' added. The configured buffer value replaces it only just before the
                            ' first save.
                            doc_insert.Bufor = 1
                            ' The sales, issue and document dates are taken unchanged from the WZ.
                            doc_insert.DataSprzedazy = DokumentHaMag_OPT.DataSprzedazy
                            doc_insert.DataWys = DokumentHaMag_OPT.DataWys
                            doc_insert.DataDok = DokumentHaMag_OPT.DataDok

                            ' The message always reports the WZ source warehouse, even when the
                            ' setting sends the PW to the configured warehouse instead.
                            Form_Status_Dodaj_Opis_Debug("generowanie dokumentu PW (ustalenie magazynu ID: " & DokumentHaMag_OPT.MagazynZrodlowyID & ")...", False, "", False)
                            If the_Magazyn_PW_naPodstawieWZ = True Then
                                doc_insert.MagazynZrodlowyID = DokumentHaMag_OPT.MagazynZrodlowyID
                            Else
                                doc_insert.MagazynZrodlowyID = the_Magazyn_PW_ID
                            End If

                            If the_CzyKontrahentPW_Nieokreslony = True Then
                                ' The fixed contractor with Knt_KntID 1 is used whenever the
                                ' contractor setting is not the exact WZ text.
                                doc_insert.Podmiot = pAppSession_INSERT.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = 1")
                            Else
                                ' The contractor is looked up by the WZ's PodID through the insert
                                ' session, so the object assigned to the PW comes from the session
                                ' that owns it.
                                doc_insert.Podmiot = pAppSession_INSERT.CreateObject("CDN.Kontrahenci").Item(" Knt_KntID = " & DokumentHaMag_OPT.PodID)
                            End If

                            ' Maps DGV row indexes to the ticked rows, as returned by the grid
                            ' wrapper.
                            Dim Zaznaczone_Wiersze_DGV As Dictionary(Of Integer, JK_Bibliotekax_4.JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
                            ' The distinct WZ item IDs, in the order they are first met. PW items
                            ' are added in this order. When nothing is ticked, the list stays
                            ' empty, both loops below do nothing, and the PW header is still saved
                            ' and linked.
                            Dim list_Tre_TreID As New List(Of Integer)
                            ' Each entry is an Object array {CenaWWD, TowarOpis, TowarID,
                            ' Dostawy_Class}. The PW loop reads them back by index 0 to 3, so the
                            ' order here and there must match.
                            Dim array_wartosci As New List(Of Object)
                            Dim temp_Wiersz As DataGridViewRow


                            ' Keys are row indexes in DGV, so the grid must not be reloaded
                            ' between ticking rows and this read.
                            Zaznaczone_Wiersze_DGV = JKDGV.GetChecked_Dictionary()

                            For Each kvPar As KeyValuePair(Of Integer, JK_Bibliotekax_4.JKDGV_Class.JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class) In Zaznaczone_Wiersze_DGV

                                ' The dictionary key is used as a row index into DGV, which is why
                                ' the grid must keep the same rows it had when the ticks were
                                ' made.
                                temp_Wiersz = DGV.Rows(kvPar.Key)
                                ' The source query joins TraElem to TraSElem, so one WZ item gives
                                ' one grid row per delivery sub-element. Deduplicating by
                                ' Tre_TreID makes each item get copied once. All of its deliveries
                                ' are then copied, not only the ticked rows, so ticking any one
                                ' delivery row of an item brings in every delivery of that item.
                                If list_Tre_TreID.Contains(temp_Wiersz.Cells("Tre_TreID").Value) = True Then
                                    Continue For
                                Else
                                    ' The cell value arrives as Object and is converted implicitly
                                    ' to Integer. For example, ticking two delivery rows of item
                                    ' 15 adds 15 once and skips the second row.
                                    list_Tre_TreID.Add(temp_Wiersz.Cells("Tre_TreID").Value)
                                End If


                            Next

                            ' Each loop pass reads one distinct WZ item and stores everything the
                            ' PW needs, before any PW item is created.
                            For Each ID_wsr As Integer In list_Tre_TreID
                                ' Each chosen item is read again from the WZ object, not from the
                                ' grid, so values edited in the ERP after the grid was loaded are
                                ' used.
                                Pozycja = DokumentHaMag_OPT.Elementy(" Tre_TreID = " & ID_wsr)
                                Form_Status_Dodaj_Opis_Debug("Wybrana pozycja WZ:" & Pozycja.TowarKod, False, "", False)
                                Form_Status_Dodaj_Opis_Debug("zapamiętanie cech wybranej pozycji WZ...", False, "", False)
                                ' A fresh delivery list per item, so deliveries of different items
                                ' never mix.
                                Dim tDostawy As New JK_Struktury.Dostawy_Class
                                Dim tDostawa As JK_Struktury.Dostawy_Class.Dostawa_Class
                                ' Each WZ delivery is kept with its own quantity. An item
                                ' delivered from two lots therefore keeps two quantities, each
                                ' with its own features.
                                For i_Dostawy As Integer = 0 To Pozycja.Dostawy.Count - 1
                                    ' Deliveries are read by zero-based index from 0 to Count - 1.
                                    ' An item with no deliveries adds no Dostawa_Class and leaves
                                    ' its delivery list as the Dostawy_Class constructor made it.
                                    Dim tDost As CDNHlmn.DostawaElem
                                    tDost = Pozycja.Dostawy.Item(i_Dostawy)
                                    tDostawa = New JK_Struktury.Dostawy_Class.Dostawa_Class
                                    With tDostawa
                                        ' The quantity of this one delivery, not the item total.
                                        ' Lots of 6 and 4 stay two entries of 6 and 4.
                                        .Ilosc = tDost.Ilosc
                                        ' Only feature slots with a non-blank code are kept. Slots
                                        ' are copied by position, so feature 3 on the WZ goes into
                                        ' feature 3 on the PW.
                                        If tDost.Cecha1_Kod.Trim <> "" Then
                                            ' The format is copied together with code and value,
                                            ' so the PW slot keeps the same kind of value as on
                                            ' the WZ, for example the date format that the grid
                                            ' expression tests for.
                                            .Format_1 = tDost.Cecha1_Format
                                            .Kod_1 = tDost.Cecha1_Kod
                                            .Wartosc_1 = tDost.Cecha1_Wartosc
                                        End If
                                        If tDost.Cecha2_Kod.Trim <> "" Then
                                            .Format_2 = tDost.Cecha2_Format
                                            .Kod_2 = tDost.Cecha2_Kod
                                            .Wartosc_2 = tDost.Cecha2_Wartosc
                                        End If
                                        If tDost.Cecha3_Kod.Trim <> "" Then
                                            .Format_3 = tDost.Cecha3_Format
                                            .Kod_3 = tDost.Cecha3_Kod
                                            .Wartosc_3 = tDost.Cecha3_Wartosc
                                        End If
                                        If tDost.Cecha4_Kod.Trim <> "" Then
                                            .Format_4 = tDost.Cecha4_Format
                                            .Kod_4 = tDost.Cecha4_Kod
                                            .Wartosc_4 = tDost.Cecha4_Wartosc
                                        End If
                                        If tDost.Cecha5_Kod.Trim <> "" Then
                                            .Format_5 = tDost.Cecha5_Format
                                            .Kod_5 = tDost.Cecha5_Kod
                                            .Wartosc_5 = tDost.Cecha5_Wartosc
                                        End If
                                        If tDost.Cecha6_Kod.Trim <> "" Then
                                            .Format_6 = tDost.Cecha6_Format
                                            .Kod_6 = tDost.Cecha6_Kod
                                            .Wartosc_6 = tDost.Cecha6_Wartosc
                                        End If
                                        If tDost.Cecha7_Kod.Trim <> "" Then
                                            .Format_7 = tDost.Cecha7_Format
                                            .Kod_7 = tDost.Cecha7_Kod
                                            .Wartosc_7 = tDost.Cecha7_Wartosc
                                        End If
                                        If tDost.Cecha8_Kod.Trim <> "" Then
                                            .Format_8 = tDost.Cecha8_Format
                                            .Kod_8 = tDost.Cecha8_Kod
                                            .Wartosc_8 = tDost.Cecha8_Wartosc
                                        End If
                                        If tDost.Cecha9_Kod.Trim <> "" Then
                                            .Format_9 = tDost.Cecha9_Format
                                            .Kod_9 = tDost.Cecha9_Kod
                                            .Wartosc_9 = tDost.Cecha9_Wartosc
                                        End If
                                        If tDost.Cecha10_Kod.Trim <> "" Then
                                            .Format_10 = tDost.Cecha10_Format
                                            .Kod_10 = tDost.Cecha10_Kod
                                            .Wartosc_10 = tDost.Cecha10_Wartosc
                                        End If
                                    End With
                                    ' Deliveries are appended in WZ order, and the PW loop replays
                                    ' them in this same order.
                                    tDostawy.Dodaj_Dostawe(tDostawa)
                                Next
                                ' The price and description are taken from the re-read WZ item.
                                ' They are stored with the deliveries, so the PW loop needs no
                                ' further WZ access.
                                array_wartosci.Add({Pozycja.CenaWWD, Pozycja.TowarOpis, Pozycja.TowarID, tDostawy})
                            Next
                            For Each k As Object In array_wartosci
                                ' k is late bound as Object. Element 3 is the delivery list, and
                                ' element 2, on the next line, is the goods ID converted to
                                ' Integer.
                                Dim tDostawy As JK_Struktury.Dostawy_Class = k(3)
                                Dim t_TwrID As Integer = k(2)


                                Form_Status_Dodaj_Opis_Debug("generowanie dokumentu PW (PdR_TwrId = " & t_TwrID & ") ...", False, "", False)
                                Form_Status_Dodaj_Opis_Debug("przepisanie wybranego towaru do PW...", False, "", False)

                                '-----------------------------------------------------------------
                                '--- przepisanie towaru z WZ na PW
                                '-----------------------------------------------------------------
                                Dim docpoz_insert As CDNHlmn.ElementHaMag

                                ' The new item is added to the PW header's Elementy collection. It
                                ' is stored only when the insert session is saved.
                                docpoz_insert = doc_insert.Elementy.AddNew

                                ' An exception while setting goods, price or description is
                                ' passed on to the outer handler, which reports it; the PW is
                                ' then not saved.
                                Try
                                    ' The goods collection comes from the insert session, the same
                                    ' session that owns doc_insert and its new item.
                                    Dim Towary As Object = pAppSession_INSERT.CreateObject("CDN.Towary")
                                    Dim Towar_OPT As Object = Towary.Item(" Twr_TwrID = " & t_TwrID)

                                    docpoz_insert.Towar = Towar_OPT
                                    ' True when the price setting is "cena z wartością 0", and
                                    ' then the PW price is 0. For any other value the WZ CenaWWD
                                    ' is copied.
                                    If the_CenaZerowa = True Then
                                        docpoz_insert.CenaT = 0
                                    Else
                                        ' Element 0 is the WZ CenaWWD, copied unchanged as CenaT.
                                        docpoz_insert.CenaT = k(0)
                                    End If

                                    ' Element 1 carries the WZ item description over to the PW
                                    ' item.
                                    docpoz_insert.TowarOpis = k(1)

                                Catch ex As Exception
                                    oo()
                                    ' Throw without an argument rethrows the same exception to the
                                    ' outer Catch, so generation stops before any save of the PW.
                                    Throw
                                End Try
                                '================================================================
                                If IsNothing(tDostawy.ListaDostaw) = False Then
                                    ' This branch is skipped only when ListaDostaw is Nothing.
                                    ' Otherwise the PW item gets deliveries rebuilt from the WZ.
                                    Form_Status_Dodaj_Opis_Debug("uzupełnienie cech w PW wybranej pozycji WZ...", False, "", False)
                                    ' Per-delivery selection is switched on and the deliveries set by Optima removed before deliveries are
                                    ' added. The deliveries below are then given one by one with
                                    ' their quantities and features, in the same order as on the
                                    ' WZ item.
                                    docpoz_insert.WyborDostaw = 1
                                    docpoz_insert.UstawDostawy()
                                    docpoz_insert.UsunDostawy()
                                    For Each ta As JK_Struktury.Dostawy_Class.Dostawa_Class In tDostawy.ListaDostaw
                                        ' Each new PW delivery is created through the item's
                                        ' Dostawy collection. Property names such as ilosc are
                                        ' matched without regard to case.
                                        Dim dostawa_insert = docpoz_insert.Dostawy.AddNew
                                        dostawa_insert.ilosc = ta.Ilosc
                                        ' Kod_n was assigned only when the WZ slot had a non-blank
                                        ' code, so an unassigned slot may hold Nothing. The
                                        ' IsNothing test comes first so that Trim is never called
                                        ' on it.
                                        If IsNothing(ta.Kod_1) = False Then
                                            If ta.Kod_1.Trim <> "" Then
                                                dostawa_insert.Cecha1_Format = ta.Format_1
                                                dostawa_insert.Cecha1_Kod = ta.Kod_1
                                                dostawa_insert.Cecha1_Wartosc = ta.Wartosc_1
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_2) = False Then
                                            If ta.Kod_2.Trim <> "" Then
                                                dostawa_insert.Cecha2_Format = ta.Format_2
                                                dostawa_insert.Cecha2_Kod = ta.Kod_2
                                                dostawa_insert.Cecha2_Wartosc = ta.Wartosc_2
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_3) = False Then
                                            If ta.Kod_3.Trim <> "" Then
                                                dostawa_insert.Cecha3_Format = ta.Format_3
                                                dostawa_insert.Cecha3_Kod = ta.Kod_3
                                                dostawa_insert.Cecha3_Wartosc = ta.Wartosc_3
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_4) = False Then
                                            If ta.Kod_4.Trim <> "" Then
                                                dostawa_insert.Cecha4_Format = ta.Format_4
                                                dostawa_insert.Cecha4_Kod = ta.Kod_4
                                                dostawa_insert.Cecha4_Wartosc = ta.Wartosc_4
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_5) = False Then
                                            If ta.Kod_5.Trim <> "" Then
                                                dostawa_insert.Cecha5_Format = ta.Format_5
                                                dostawa_insert.Cecha5_Kod = ta.Kod_5
                                                dostawa_insert.Cecha5_Wartosc = ta.Wartosc_5
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_6) = False Then
                                            If ta.Kod_6.Trim <> "" Then
                                                dostawa_insert.Cecha6_Format = ta.Format_6
                                                dostawa_insert.Cecha6_Kod = ta.Kod_6
                                                dostawa_insert.Cecha6_Wartosc = ta.Wartosc_6
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_7) = False Then
                                            If ta.Kod_7.Trim <> "" Then
                                                dostawa_insert.Cecha7_Format = ta.Format_7
                                                dostawa_insert.Cecha7_Kod = ta.Kod_7
                                                dostawa_insert.Cecha7_Wartosc = ta.Wartosc_7
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_8) = False Then
                                            If ta.Kod_8.Trim <> "" Then
                                                dostawa_insert.Cecha8_Format = ta.Format_8
                                                dostawa_insert.Cecha8_Kod = ta.Kod_8
                                                dostawa_insert.Cecha8_Wartosc = ta.Wartosc_8
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_9) = False Then
                                            If ta.Kod_9.Trim <> "" Then
                                                dostawa_insert.Cecha9_Format = ta.Format_9
                                                dostawa_insert.Cecha9_Kod = ta.Kod_9
                                                dostawa_insert.Cecha9_Wartosc = ta.Wartosc_9
                                            End If
                                        End If
                                        If IsNothing(ta.Kod_10) = False Then
                                            If ta.Kod_10.Trim <> "" Then
                                                dostawa_insert.Cecha10_Format = ta.Format_10
                                                dostawa_insert.Cecha10_Kod = ta.Kod_10
                                                dostawa_insert.Cecha10_Wartosc = ta.Wartosc_10
                                            End If
                                        End If
                                    Next
                                    '================================================================
                                End If

                            Next
                            Form_Status_Dodaj_Opis_Debug("zapis PW...", False, "", False)
                            ' Replaces the temporary Bufor = 1 with the setting: 1 for "Tak", 0
                            ' otherwise.
                            doc_insert.Bufor = the_ZostawićWBuforze
                            ' The first save writes the PW and its items. The PW NumerPelny read a
                            ' few lines below is taken after this save.
                            pAppSession_INSERT.Save()

                            Form_Status_Dodaj_Opis_Debug("podpięcie dokumentów powiązanych...", False, "", False)

                            ' The definition is fetched through the insert session by the
                            ' configured numeric ID, so both attributes share its ID and code.
                            Dim the_Definicja_atrybutu_Obj As CDNTwrb1.DefAtrybutClass
                            ' The attribute definition is looked up by the configured ID. The same
                            ' definition, with its ID and code, is written on both documents.
                            the_Definicja_atrybutu_Obj = pAppSession_INSERT.CreateObject("CDN.DefAtrybuty").Item(" Dea_DeaID = " & the_ID_atrybutu_dla_info_o_powiazanych_dokum & " ")
                            ' The PW attribute holds the WZ full number, linking the PW back to
                            ' its source.
                            Dim Atrybut_WZ_PW_Doc_insert As CDNTwrb1.DokAtrybutClass = doc_insert.Atrybuty.AddNew
                            Atrybut_WZ_PW_Doc_insert.DeAID = the_Definicja_atrybutu_Obj.ID
                            Atrybut_WZ_PW_Doc_insert.Kod = the_Definicja_atrybutu_Obj.Kod
                            Atrybut_WZ_PW_Doc_insert.Wartosc = DokumentHaMag_OPT.NumerPelny

                            Dim Atrybut_WZ As CDNTwrb1.DokAtrybutClass
                            ' The WZ attribute is added through the reading session. It is stored
                            ' only by pAppSession.Save at the end.
                            Atrybut_WZ = DokumentHaMag_OPT.Atrybuty.AddNew
                            Atrybut_WZ.DeAID = the_Definicja_atrybutu_Obj.ID
                            Atrybut_WZ.Kod = the_Definicja_atrybutu_Obj.Kod
                            ' Holds the PW number read after its first save. This is the text that
                            ' the PW column of the document list shows for the WZ.
                            Atrybut_WZ.Wartosc = doc_insert.NumerPelny

                            ' This second save of the insert session stores the attribute that
                            ' points from the PW to the WZ number.
                            pAppSession_INSERT.Save()

                            ' The WZ session is saved last. If any earlier step throws, the WZ
                            ' attribute is never stored, even though the PW may already be saved.
                            pAppSession.Save()
                            Form_Status_Dodaj_Opis_Debug("koniec generowania dokumentów.", False, "", False)
                        End With
                    End With
                End With

            Catch ex As Exception
                ' Errors are written to the status window and generation stops at the failing
                ' step. Logout and the grid refresh below still run.
                Form_Status_Dodaj_Opis("#CBlad! => " & ex.Message, False, "", False, False)
                ' Brings the status window forward, so that the error just written is visible.
                Form_Status_Formatka.Focus()
            End Try

            ' Logout runs whether the Try block succeeded or not.
            JK_Bibliotekax_4.JK_Module_Optima.Wylogowanie(Nothing, False)

            TS_ProgressBar.Visible = False
            TSL_Status.Visible = True
            ' Shown only after a successful login, whether or not the generation itself failed.
            TSL_Status.Text = "Zakonczono generowanie."
            '=============================================================================================
        End If
        '-----------------------------------------------------------------------------------------------------------------------------
        Button_Zapisz.Enabled = False
        ' Also reached when the login fails. Then nothing was generated, but the list is still
        ' reset and reloaded, and in command-line mode the process may still end.
        JKDGV_Dok.Usun_Filtry_DGV()
        ' Filters are cleared and the list is reloaded so that the PW column shows the link just
        ' written.
        JKDGV_Dok.Odswiez_DGV(True, Nothing, False)
        ' If this clearing raises SelectionChanged, the handler sets -1 in list mode and empties
        ' the item grid. In command-line mode it reloads the passed WZ.
        DGV_DOK.ClearSelection()
        Form_Status_Dodaj_Opis("Zakonczono generowanie.", False, "", False, False)
        ' Closes the JK_Powiedz(True) made at the start of the run.
        JK_Powiedz(False)
        '===============================================================
        If Parameters.Trim = "" Then
        Else
            ' In command-line mode the process ends only when the run recorded no warnings and no
            ' errors. Otherwise the form stays open so the status messages can be read.
            If Form_Status_Ostrzezen = 0 AndAlso Form_Status_Bledow = 0 Then
                End
            End If
        End If
        '================================================================

    End Sub

    Private Sub DGV_DOK_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles DGV_DOK.RowPrePaint
        If e.RowIndex > -1 Then

        End If
    End Sub
    ''' <summary>
    ''' The selected WZ drives the item grid. With no selection the ID becomes -1, which matches no
    ''' items and empties the grid. In command-line mode the passed ID is always kept.
    ''' </summary>
    Private Sub DGV_DOK_SelectionChanged(sender As Object, e As EventArgs) Handles DGV_DOK.SelectionChanged
        If _load = True Then Exit Sub

        ' List mode: the selected row decides which WZ's items are shown.
        If Parameters.Trim = "" Then
            If DGV_DOK.SelectedCells.Count > 0 Then
                ' The first entry of SelectedCells decides the row. When cells of several rows are
                ' selected, that entry's row is used. Its hidden Trn_TrnID value is converted to
                ' Integer implicitly, for example 1234.
                Current_WZ_TrnID = DGV_DOK.Rows(DGV_DOK.SelectedCells(0).RowIndex).Cells.Item("Trn_TrnID").Value
                ' The item grid filter is rebuilt from the selected row's hidden Trn_TrnID column,
                ' so that column must stay in the document grid's column list.
                JKDGV.DataSource_Where = " Tre_TrNID = " & Current_WZ_TrnID
            Else
                ' Nothing is selected, so -1 gives " Tre_TrNID = -1", which matches no items, and
                ' the grid is cleared.
                Current_WZ_TrnID = -1
                JKDGV.DataSource_Where = " Tre_TrNID = " & Current_WZ_TrnID
            End If
        Else
            ' Command-line mode: any selection change only reapplies the passed TrnID.
            JKDGV.DataSource_Where = " Tre_TrNID = " & Current_WZ_TrnID
        End If

        ' The item grid is reloaded on every selection change after load. Changing the document
        ' selection after ticking items therefore reloads the rows whose ticks Button_Zapisz_Click
        ' reads.
        JKDGV.Odswiez_DGV(True, Nothing, False)
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValueChanged



    End Sub


End Class
