''' <summary>One test a job of the program, through Form1 as the program creates it.</summary>
Public Class Testy_Programu

    <Fact>
    Sub Start_pokazuje_dokumenty_WZ()
        Od_Nowa(True)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        Dim lista As DataTable = f.DGV_DOK.DataSource
                        ' Sorting by number in the Select call keeps the assertion independent of
                        ' the order in which the grid loaded the WZ rows.
                        Assert.Equal({"WZ/1/2026", "WZ/2/2026"}, lista.Select("", "TrN_NumerPelny").Select(Function(w) w("TrN_NumerPelny").ToString))
                        Dim wz = lista.Select("TrN_NumerPelny = 'WZ/1/2026'")(0)
                        Assert.Equal("Alfa sp. z o.o.", wz("TrN_PodNazwa1"))
                        Assert.Equal(#12/1/2026#, wz("TrN_DataDok"))
                        Assert.Equal("MAGAZYN", wz("Magazyn"))
                        Assert.Equal("", wz("PW"))
                        ' The item grid stays empty until a WZ is chosen in the list.
                        Assert.Equal(0, f.DGV.Rows.Count)
                        ' Komunikaty is filled by the timer that Uruchom starts, which records
                        ' each message window's text and closes it, so this checks the message was
                        ' shown during start-up.
                        Assert.Contains(Komunikaty, Function(k) k.Contains("Pamietaj!!!"))
                    End Sub)
    End Sub

    <Fact>
    Sub Wybor_WZ_pokazuje_jego_pozycje_po_dostawie_w_wierszu()
        Od_Nowa(True)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        ' Wybierz_WZ only moves the current cell, so the form loads the item grid
                        ' in response to that change.
                        Wybierz_WZ(f, "WZ/1/2026")
                        Dim pozycje As DataTable = f.DGV.DataSource
                        ' T1 fills two rows, 3 and 2, one per delivery; the generation test below
                        ' expects them merged into one PW item of 5 = 3 + 2.
                        Assert.Equal({"T1 3.0000", "T1 2.0000", "T2 2.0000"}, pozycje.Select().Select(Function(w) w("Tre_TwrKod") & " " & w("TrS_Ilosc")))
                        ' A feature cell holds the feature's code and its value, separated by a
                        ' line break.
                        Assert.Equal("PARTIA" & vbCrLf & "P-001", pozycje.Rows(0)("Cecha_01"))
                        Assert.Equal("DATA_WAZNOSCI" & vbCrLf & "2026-06-30", pozycje.Rows(0)("Cecha_02"))
                        Assert.True(f.DGV.Columns("Cecha_03").Visible)
                        Assert.False(f.DGV.Columns("Cecha_04").Visible)
                    End Sub)
    End Sub

    <Fact>
    Sub Generowanie_tworzy_PW_z_dostawami_i_laczy_dokumenty()
        ' False turns the demo state off, so pressing the button writes documents to the database.
        Od_Nowa(False)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        Wybierz_WZ(f, "WZ/1/2026")
                        ' Saving stays disabled until at least one item row is ticked.
                        Assert.False(f.Button_Zapisz.Enabled)
                        ' Only the second row (T1, 2) is ticked, yet the asserts below expect one
                        ' PW item for T1 of 5 carrying both deliveries, so ticking one delivery
                        ' row brings in its item's other rows.
                        Zaznacz(f, 1)
                        Assert.True(f.Button_Zapisz.Enabled)
                        f.Button_Zapisz.PerformClick()
                        Assert.Equal(0, f.Form_Status_Bledow)
                        Dim lista As DataTable = f.DGV_DOK.DataSource
                        Assert.Equal("PW/1/2026", lista.Select("TrN_NumerPelny = 'WZ/1/2026'")(0)("PW"))
                    End Sub)
        ' The database checks run after Na_Watku_UI has returned and the windows are disposed;
        ' Single fails on zero or several PW rows.
        Dim pw = Sql("SELECT * FROM cdn.tranag WHERE trn_numerpelny = 'PW/1/2026'").Single
        ' With no stored settings the PW gets warehouse 1, contractor 2 and buffer 1, and takes
        ' the WZ's document date; the options test below changes each of these.
        Assert.Equal({1, 2, 1, #12/1/2026#}, {pw("trn_magzrdid"), pw("trn_podid"), pw("trn_bufor"), pw("trn_datadok")})
        ' Price 0.00 is what the default price setting gives; the options test expects 12.5 once
        ' the price is taken from the WZ value.
        Assert.Equal({"T1 5.0000 0.00"}, Sql("SELECT * FROM cdn.traelem WHERE tre_trnid = " & pw("trn_trnid")).Select(Function(w) w("tre_twrkod") & " " & w("tre_iloscjm") & " " & w("tre_cenawwd")))
        ' Ordering by trs_trsid puts the deliveries in the WZ's own order, 3 before 2, each with
        ' its batch and expiry features copied from the WZ.
        Assert.Equal({"3.0000 PARTIA P-001 DATA_WAZNOSCI 82364 4", "2.0000 PARTIA P-002 DATA_WAZNOSCI 82456 4"},
                     Sql("SELECT * FROM cdn.traselem JOIN cdn.traelem ON tre_treid = trs_treid JOIN cdn.traselemcechy ON tsc_trsid = trs_trsid WHERE tre_trnid = " & pw("trn_trnid") & " ORDER BY trs_trsid").
                        Select(Function(w) String.Join(" ", w("trs_ilosc"), w("tsc_cecha1_kod"), w("tsc_cecha1_wartosc"), w("tsc_cecha2_kod"), w("tsc_cecha2_wartosc"), w("tsc_cecha2_format"))))
        ' Both documents get a link attribute naming the other; ordering by dat_datid means the
        ' PW's attribute is expected to be written before the WZ's.
        Assert.Equal({"PW/1/2026 WZ/1/2026", "WZ/1/2026 PW/1/2026"},
                     Sql("SELECT trn_numerpelny, dat_wartosctxt FROM cdn.dokatrybuty JOIN cdn.tranag ON trn_trnid = dat_trnid WHERE dat_deaid = 1 ORDER BY dat_datid").Select(Function(w) w(0) & " " & w(1)))
    End Sub

    <Fact>
    Sub Wersja_demo_nie_generuje()
        ' Wersja_Demo_Na_Starcie is read in Main before any test changes the flag, so this
        ' confirms the library really starts in demo mode and the refusal is not produced only by
        ' Od_Nowa.
        Assert.True(Wersja_Demo_Na_Starcie)
        Od_Nowa(True)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        Wybierz_WZ(f, "WZ/1/2026")
                        Zaznacz(f, 0)
                        f.Button_Zapisz.PerformClick()
                        Assert.Contains(Komunikaty, Function(k) k.Contains("Wersja demo nie generuje dokumentów!"))
                    End Sub)
        ' The options test finds its PW by type 303, so an empty result means no PW at all was
        ' written.
        Assert.Empty(Sql("SELECT * FROM cdn.tranag WHERE trn_typdokumentu = 303"))
    End Sub

    <Fact>
    Sub Ustawienia_z_edytora_Opcje_ustalaja_magazyn_kontrahenta_cene_i_bufor()
        Od_Nowa(False)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        ' The first item of the top status strip opens the options window.
                        f.SS_Gorny.Items(0).PerformClick()
                        Assert.True(f._Form_Opcje.Visible)
                        For Each zmiana In New Dictionary(Of String, String) From {{"Magazyn PW na podstawie", "ID magazynu docelowego dla PW"}, {"ID magazynu docelowego dla PW", "2"},
                                            {"Kontrahent PW", "NIEOKREŚLONY"}, {"Cenę na dokumencie ustawić jako", "cena z wartością z WZ"},
                                            {"Czy pozostawić dokument w buforze", "Nie"}}
                            ' Each editor is found by its Tag matching the setting's label; Single
                            ' fails if none or several match.
                            Dim edytor = f._Form_Opcje.Tabela.Controls.Cast(Of Control).Single(Function(c) zmiana.Key.Equals(c.Tag))
                            ' A ComboBox gets SelectedItem, so the value must equal one of its
                            ' items; any other editor just gets its Text.
                            If TypeOf edytor Is ComboBox Then CType(edytor, ComboBox).SelectedItem = zmiana.Value Else edytor.Text = zmiana.Value
                        Next
                        f._Form_Opcje.Button_Zapisz.PerformClick()
                        Wybierz_WZ(f, "WZ/1/2026")
                        Zaznacz(f, 0)
                        f.Button_Zapisz.PerformClick()
                    End Sub)
        Dim pw = Sql("SELECT * FROM cdn.tranag JOIN cdn.traelem ON tre_trnid = trn_trnid WHERE trn_typdokumentu = 303").Single
        ' The expected values follow the edits: warehouse 2 from the ID field, contractor 1 shown
        ' as "Nieokreślony", buffer 0 from "Nie", and price 12.5 from the WZ's value.
        Assert.Equal({2, 1, "Nieokreślony", 0, 12.5D}, {pw("trn_magzrdid"), pw("trn_podid"), pw("trn_podnazwa1"), pw("trn_bufor"), pw("tre_cenawwd")})
    End Sub

    ''' <summary>An unknown link attribute, and goods no longer in the company's list.</summary>
    <Theory>
    <InlineData("99", "")>
    <InlineData("", "ALTER TABLE cdn.traelem DROP CONSTRAINT traelem_tre_twrid_fkey; DELETE FROM cdn.towary WHERE twr_twrid = 1")>
    Sub Blad_generowania_trafia_do_okna_statusu_i_logu(ID_Atrybutu As String, Zmiana_Bazy As String)
        Od_Nowa(False)
        ' The setting is stored before Uruchom, so the program reads attribute 99, which the
        ' sample database lacks, when it links the documents.
        If ID_Atrybutu <> "" Then JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("ID atrybutu dla infomacji o powiązanych dokumentach", ID_Atrybutu)
        ' The foreign key is dropped first so the goods row can be deleted while the WZ item still
        ' points at it.
        If Zmiana_Bazy <> "" Then Sql(Zmiana_Bazy)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        Wybierz_WZ(f, "WZ/1/2026")
                        Zaznacz(f, 0)
                        f.Button_Zapisz.PerformClick()
                        Assert.Equal(1, f.Form_Status_Bledow)
                        ' The error line is picked by its red colour; Single also requires exactly
                        ' one such line.
                        Dim linia = CType(f.Form_Status_Formatka.Controls(0), ListView).Items.Cast(Of ListViewItem).Single(Function(l) l.ForeColor = Drawing.Color.Red)
                        Assert.StartsWith("Blad! => ", linia.Text)
                    End Sub)
        ' Od_Nowa deleted the log at the start, so the text found here comes from this run.
        Assert.Contains("Blad! => ", IO.File.ReadAllText(Log_Bledow))
    End Sub

    ''' <summary>The grids: the refresh button reloads both, typing filters by the current column, and the context menu shows only the columns not locked.</summary>
    <Fact>
    Sub Siatki_odswiezanie_szukanie_i_kolumny_do_pokazania()
        Od_Nowa(True)
        Na_Watku_UI(Sub()
                        Dim f = Uruchom()
                        Wybierz_WZ(f, "WZ/1/2026")
                        ' Both changes go straight to the database while the form is open, so only
                        ' the refresh can make them visible.
                        Sql("INSERT INTO cdn.tranag (trn_typdokumentu, trn_rodzaj, trn_numerpelny, trn_magzrdid) VALUES (306, 306000, 'WZ/3/2026', 1); UPDATE cdn.traselem SET trs_ilosc = 4 WHERE trs_trsid = 1")
                        f.Button_Odswiez.PerformClick()
                        Assert.Equal(3, f.DGV_DOK.Rows.Count)
                        ' Quantity 4 appearing proves the refresh reloaded the item grid as well
                        ' as the WZ list.
                        Assert.Contains(4D, f.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(w) CDec(w.Cells("TrS_Ilosc").Value)))

                        ' The current cell's column decides which column typing filters on.
                        f.DGV.CurrentCell = f.DGV.Rows(0).Cells("Tre_TwrKod")
                        ' OnKeyPress is protected, so reflection calls it to feed each character
                        ' as if typed.
                        Dim pisz = GetType(Control).GetMethod("OnKeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                        For Each znak In "t2"
                            pisz.Invoke(f.DGV, {New KeyPressEventArgs(znak)})
                        Next
                        ' Lowercase "t2" keeps only the T2 row, so the filter ignores case.
                        Assert.Equal({"T2"}, f.DGV.Rows.Cast(Of DataGridViewRow).Select(Function(w) w.Cells("Tre_TwrKod").Value))
                        f.JKDGV.Usun_Filtry_DGV()
                        Assert.Equal(3, f.DGV.Rows.Count)

                        ' The menu is opened as a right click would open it, before its column
                        ' submenu is read.
                        f.DGV.ContextMenuStrip.Show(f.DGV, 5, 5)
                        Dim kolumny = CType(f.DGV.ContextMenuStrip.Items("TSMI_Kolumny"), ToolStripMenuItem).DropDownItems.Cast(Of ToolStripItem).Select(Function(p) p.Text).ToList
                        Assert.Contains("Cecha 4", kolumny)
                        Assert.Contains("Trs_TrSIdDost", kolumny)
                        Assert.DoesNotContain("Tre_TreID", kolumny)
                    End Sub)
    End Sub

    ''' <summary>The process started with one TrnID: only that WZ; it ends after a clean run, and stays open after an error.</summary>
    <Theory>
    <InlineData("", 0)>
    <InlineData("99", 2)>
    Sub Tryb_jednego_WZ(ID_Atrybutu As String, Kod_Wyjscia As Integer)
        ' With no stored attribute the run is clean and ends with 0; with 99 generation fails, the
        ' window stays open and Main returns 2.
        Od_Nowa(False)
        If ID_Atrybutu <> "" Then JK_Bibliotekax_4.JK_Rejestry.Rejestr_Zapisz("ID atrybutu dla infomacji o powiązanych dokumentach", ID_Atrybutu)
        ' The test exe runs itself under mono with the single argument 1, which Main takes as
        ' TrnID 1; the path is quoted so spaces in it survive.
        Dim start As New ProcessStartInfo("mono", """" & Reflection.Assembly.GetEntryAssembly.Location & """ 1") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using proces = Process.Start(start)
            ' Output is read to its end before WaitForExit, so a full output pipe cannot leave
            ' both processes waiting on each other.
            Dim wyjscie = proces.StandardOutput.ReadToEnd
            proces.WaitForExit()
            ' Main prints the label, the item row count and whether the list panel is collapsed:
            ' in this mode all three items show and the WZ list is hidden.
            Assert.StartsWith("Pozycje dokumentu : WZ/1/2026 | 3 | True", wyjscie)
            Assert.Equal(Kod_Wyjscia, proces.ExitCode)
        End Using
        ' Even in the error case the PW itself is expected to exist, so the error comes after the
        ' document is written.
        Assert.Single(Sql("SELECT * FROM cdn.tranag WHERE trn_numerpelny = 'PW/1/2026'"))
    End Sub
End Class
