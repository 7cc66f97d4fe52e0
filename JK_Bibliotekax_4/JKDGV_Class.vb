''' <summary>
''' A DataGridView filled from SQL: one column per Kolumna_Class, named by its alias; rows can be
''' ticked, hidden columns shown from the context menu, rows filtered by typing (auto search), and
''' a summing row under the grid totals its numeric columns.
''' </summary>
Public Class JKDGV_Class
    Public Enum DGV_Typ_Kolumny_Enum
        Text
    End Enum
    Public Enum DataSource_Type_Enum
        DataGridView
    End Enum

    ''' <summary>
    ''' DataSource_From and DataSource_Where are public so a caller can change them between
    ''' refreshes. Odswiez_DGV reads both again each time it builds its query.
    ''' </summary>
    Public DataSource_From, DataSource_Where As String
    ''' <summary>
    ''' Because the field is declared WithEvents, the Handles clauses below attach to whatever grid
    ''' is assigned here; the constructor's assignment is what hooks them up.
    ''' </summary>
    Private WithEvents DGV As DataGridView
    Private ReadOnly Kolumny As Kolumny_Class
    Private ReadOnly CheckBox_AutoSzukanie As CheckBox
    ''' <summary>
    ''' Stays Nothing when the constructor is told not to add a tick column. Zaznaczony,
    ''' DGV_CellClick and DGV_CellValueChanged test for that first, so without the column no row
    ''' ever counts as ticked.
    ''' </summary>
    Private ReadOnly Kolumna_Zaznaczenia As DataGridViewCheckBoxColumn
    Private ReadOnly Menu As New ContextMenuStrip
    Private ReadOnly Wiersz_Sumowania As New Label With {.Dock = DockStyle.Bottom, .Height = 18}
    ''' <summary>
    ''' Controls that Ustaw_Enabled enables only while at least one row is ticked.
    ''' </summary>
    Private ReadOnly EnabledAfterCheck As New List(Of Control)
    ''' <summary>
    ''' Filtr_Tekst is the typed search text and Filtr_Kolumna is the DataPropertyName it filters
    ''' on. An empty Filtr_Tekst means no filter, and Filtr_Kolumna is chosen again only while
    ''' Filtr_Tekst is empty.
    ''' </summary>
    Private Filtr_Tekst As String = "", Filtr_Kolumna As String = ""

    ''' <summary>
    ''' Only the named parameters are used; CheckBox_EditOnGrid, DataSource_Type and every Opcja_
    ''' argument are ignored. The grid's columns are built from Kolumny here, so columns must be
    ''' registered before the constructor runs.
    ''' </summary>
    Public Sub New(DGV As DataGridView, Kolumny As Kolumny_Class, CheckBox_EditOnGrid As CheckBox, Opcja_4 As Object, Opcja_5 As Object, Opcja_6 As Object,
                   CheckBox_AutoSzukanie As CheckBox, Button_Odswiez As Button, Czy_Kolumna_Zaznaczenia As Boolean,
                   Opcja_10 As Object, Opcja_11 As Object, Opcja_12 As Object, Opcja_13 As Object, Opcja_14 As Object,
                   DataSource_Type As DataSource_Type_Enum, Opcja_16 As Object, DataSource_From As String, DataSource_Where As String,
                   Opcja_19 As String, Opcja_20 As Boolean, Opcja_21 As Integer, Opcja_22 As Object, Opcja_23 As Object)
        Me.DGV = DGV
        Me.Kolumny = Kolumny
        Me.CheckBox_AutoSzukanie = CheckBox_AutoSzukanie
        Me.DataSource_From = DataSource_From
        Me.DataSource_Where = DataSource_Where
        ' With automatic columns off, binding a DataTable in Odswiez_DGV adds no columns of its
        ' own. Cells are filled only through each column's DataPropertyName.
        DGV.AutoGenerateColumns = False
        DGV.Columns.Clear()
        If Czy_Kolumna_Zaznaczenia Then
            ' ReadOnly keeps the user from editing the box directly; DGV_CellClick toggles the
            ' tick in code instead.
            Kolumna_Zaznaczenia = New DataGridViewCheckBoxColumn With {.Name = "JK_Zaznaczenie", .HeaderText = "", .Width = 24, .ReadOnly = True}
            DGV.Columns.Add(Kolumna_Zaznaczenia)
        End If
        For Each k In Kolumny.Lista
            ' Both the name and the bound property are the alias. DGV.Columns(alias) therefore
            ' finds the column for the menu, painting and Zmien_Parametry_Kolumny, and the query's
            ' column of the same alias fills it.
            Dim kolumna As New DataGridViewTextBoxColumn With {.Name = k.SQL_DataColumn_Alias, .DataPropertyName = k.SQL_DataColumn_Alias}
            k.Ustaw(kolumna)
            DGV.Columns.Add(kolumna)
        Next
        ' Odswiez_DGV ignores its three arguments.
        If Button_Odswiez IsNot Nothing Then AddHandler Button_Odswiez.Click, Sub() Odswiez_DGV(True, Nothing, False)

        Dim pokaz As New ToolStripMenuItem("Pokaż kolumny") With {.Name = "TSMI_Kolumny"}
        Menu.Items.Add(pokaz)
        ' The submenu is rebuilt each time the menu opens, so its ticks follow the columns'
        ' current Visible, including changes made by Zmien_Parametry_Kolumny. Columns with
        ' DGV_Zablokuj_Pokazanie_Kolumny get no item.
        AddHandler Menu.Opening, Sub()
                                     pokaz.DropDownItems.Clear()
                                     For Each k In Kolumny.Lista.Where(Function(x) Not x.DGV_Zablokuj_Pokazanie_Kolumny)
                                         Dim kolumna = DGV.Columns(k.SQL_DataColumn_Alias)
                                         Dim pozycja As New ToolStripMenuItem(k.DGV_ColumnHeaderText) With {.CheckOnClick = True, .Checked = kolumna.Visible}
                                         ' CheckOnClick flips Checked before this runs, so
                                         ' clicking a ticked item hides its column.
                                         AddHandler pozycja.CheckedChanged, Sub() kolumna.Visible = pozycja.Checked
                                         pokaz.DropDownItems.Add(pozycja)
                                     Next
                                 End Sub
        DGV.ContextMenuStrip = Menu

        ' The sum label is docked at the bottom of the grid's parent, and the grid is shortened by
        ' the label's 18 px. If the grid has no parent yet, the label is never placed on any form.
        If DGV.Parent IsNot Nothing Then
            DGV.Parent.Controls.Add(Wiersz_Sumowania)
            DGV.Height -= Wiersz_Sumowania.Height
        End If
    End Sub

    ''' <summary>Runs SELECT (select) AS "alias", … FROM … WHERE DataSource_Where and binds the DataTable.</summary>
    Public Sub Odswiez_DGV(Opcja_1 As Boolean, Opcja_2 As Object, Opcja_3 As Boolean)
        ' Each select expression is wrapped in parentheses and aliased in double quotes:
        ' expression a + b with alias Suma gives (a + b) AS "Suma". A blank DataSource_Where
        ' leaves out WHERE.
        Dim sql = "SELECT " & String.Join(", ", Kolumny.Lista.Select(Function(k) "(" & k.SQL_DataColumn_Select & ") AS """ & k.SQL_DataColumn_Alias & """")) &
                  " FROM " & DataSource_From & If(DataSource_Where.Trim = "", "", " WHERE " & DataSource_Where)
        Dim tabela As New DataTable
        ' The connection is opened by Nowe_Polaczenie, and both it and the adapter are disposed
        ' after Fill. The filled DataTable needs neither afterwards.
        Using polaczenie = Nowe_Polaczenie(), adapter = Nowy_Adapter(sql, polaczenie)
            adapter.Fill(tabela)
        End Using
        ' Binding a new table replaces all rows, so earlier ticks are lost. Filtruj then applies
        ' the current typed filter to the new table and updates heights, sums and enabled
        ' controls.
        DGV.DataSource = tabela
        Filtruj()
    End Sub

    Public Sub Dodaj_Control_Do_EnabledAfterCheck(Kontrolka As Control)
        EnabledAfterCheck.Add(Kontrolka)
    End Sub

    ''' <summary>The ticked rows, keyed by their index in the grid.</summary>
    Public Function GetChecked_Dictionary() As Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
        ' The key is the row's index in the grid as shown, so with a filter on it indexes the
        ' filtered rows. Each value pairs the grid row with its DataRow taken from DataBoundItem.
        GetChecked_Dictionary = New Dictionary(Of Integer, JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class)
        For Each w As DataGridViewRow In DGV.Rows
            If Zaznaczony(w) Then GetChecked_Dictionary.Add(w.Index, New JK_Dictionary_DataGridViewRow.DataGridViewRow_DataRow_Class With {
                .Wiersz_DGV = w, .Wiersz_Danych = CType(w.DataBoundItem, DataRowView).Row})
        Next
    End Function

    Public Sub Ukryj_Menu(Nazwa As String)
        ' Find with True also searches submenus. The column chooser was created with the name
        ' TSMI_Kolumny, so passing that name hides it.
        For Each pozycja In Menu.Items.Find(Nazwa, True)
            pozycja.Visible = False
        Next
    End Sub

    Public Sub WierszSumowania_Ukryj()
        ' The guard stops a second call from growing the grid twice.
        If Not Wiersz_Sumowania.Visible Then Exit Sub
        Wiersz_Sumowania.Visible = False
        DGV.Height += Wiersz_Sumowania.Height
    End Sub

    Public Sub Usun_Filtry_DGV()
        ' Filtr_Kolumna is kept, but because the text is now empty the next typed key picks the
        ' column again.
        Filtr_Tekst = ""
        Filtruj()
    End Sub

    Private Function Zaznaczony(w As DataGridViewRow) As Boolean
        ' A cell never ticked holds Nothing, which If turns into False.
        Return Kolumna_Zaznaczenia IsNot Nothing AndAlso CBool(If(w.Cells(Kolumna_Zaznaczenia.Index).Value, False))
    End Function

    Private Sub Filtruj()
        Dim tabela As DataTable = DGV.DataSource
        If tabela Is Nothing Then Exit Sub
        ' Each *, %, [ and ] is wrapped in brackets so the DataView LIKE takes it literally, and
        ' each ' is doubled. Typing 5% gives Convert([col], 'System.String') LIKE '%5[%]%'.
        ' Convert lets number and date columns be searched as text.
        tabela.DefaultView.RowFilter = If(Filtr_Tekst = "", "", "Convert([" & Filtr_Kolumna & "], 'System.String') LIKE '%" &
                                          Text.RegularExpressions.Regex.Replace(Filtr_Tekst, "[*%\[\]]", "[$0]").Replace("'", "''") & "%'")
        Po_Zmianie_Wierszy()
    End Sub

    ''' <summary>A click on the tick cell ticks or unticks the row.</summary>
    Private Sub DGV_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellClick
        ' RowIndex -1 is the header row.
        If Kolumna_Zaznaczenia Is Nothing OrElse e.RowIndex < 0 OrElse e.ColumnIndex <> Kolumna_Zaznaczenia.Index Then Exit Sub
        ' Setting the value raises CellValueChanged, which refreshes the EnabledAfterCheck
        ' controls.
        DGV.Rows(e.RowIndex).Cells(e.ColumnIndex).Value = Not Zaznaczony(DGV.Rows(e.RowIndex))
    End Sub

    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValueChanged
        If Kolumna_Zaznaczenia IsNot Nothing AndAlso e.ColumnIndex = Kolumna_Zaznaczenia.Index Then Ustaw_Enabled()
    End Sub

    Private Sub Ustaw_Enabled()
        Dim jest = DGV.Rows.Cast(Of DataGridViewRow).Any(AddressOf Zaznaczony)
        For Each k In EnabledAfterCheck
            k.Enabled = jest
        Next
    End Sub

    ''' <summary>
    ''' After each binding or filter, and once the grid is shown: the ticks are gone, the rows are as
    ''' high as the lines of their text, and the sums are those of the rows shown.
    ''' </summary>
    Private Sub Po_Zmianie_Wierszy() Handles DGV.VisibleChanged
        Dim tabela As DataTable = DGV.DataSource
        If tabela Is Nothing Then Exit Sub
        ' The enabled state is recomputed after every new binding or filter.
        Ustaw_Enabled()
        For Each w As DataGridViewRow In DGV.Rows
            ' Each visible cell's formatted text is split at line feeds and the largest line count
            ' wins, or 1 if no cell is visible. For text a, b and c on three lines the count is 3,
            ' so with a 13 px font the row is at least 3*(13+2)+6 = 51 px.
            Dim linie = w.Cells.Cast(Of DataGridViewCell).Where(Function(c) c.Visible).Select(Function(c) c.FormattedValue.ToString.Split(ChrW(10)).Length).DefaultIfEmpty(1).Max
            w.Height = Math.Max(DGV.RowTemplate.Height, linie * (DGV.Font.Height + 2) + 6)
        Next
        Dim sumy As New List(Of String)
        For Each kolumna As DataGridViewColumn In DGV.Columns
            ' This skips hidden columns and the tick column, whose empty DataPropertyName is not a
            ' table column.
            If Not kolumna.Visible OrElse Not tabela.Columns.Contains(kolumna.DataPropertyName) Then Continue For
            Dim typ = tabela.Columns(kolumna.DataPropertyName).DataType
            ' Only Decimal and Double columns are summed; integer columns get no sum.
            If typ IsNot GetType(Decimal) AndAlso typ IsNot GetType(Double) Then Continue For
            ' The sum runs over DefaultView, so only rows passing the current filter count. DBNull
            ' counts as 0.
            Dim suma = tabela.DefaultView.Cast(Of DataRowView).Sum(Function(w) If(IsDBNull(w(kolumna.DataPropertyName)), 0D, CDec(w(kolumna.DataPropertyName))))
            ' The sum uses the column's display format, so a column formatted N2 shows its sum
            ' with two decimals.
            sumy.Add(kolumna.HeaderText & ": " & suma.ToString(kolumna.DefaultCellStyle.Format).Trim)
        Next
        Wiersz_Sumowania.Text = "Suma  " & String.Join("   ", sumy)
    End Sub

    ''' <summary>Auto search: typing filters the rows by the column current when it began; Backspace takes a letter back, Escape clears.</summary>
    Private Sub DGV_KeyPress(sender As Object, e As KeyPressEventArgs) Handles DGV.KeyPress
        ' Auto search runs only when a checkbox was given and it is ticked.
        If CheckBox_AutoSzukanie Is Nothing OrElse Not CheckBox_AutoSzukanie.Checked Then Exit Sub
        ' The column is fixed when the first character is typed, and later keys keep filtering it
        ' even if the current cell moves. The tick column has no DataPropertyName, so it starts no
        ' search.
        If Filtr_Tekst = "" Then
            If DGV.CurrentCell Is Nothing OrElse DGV.CurrentCell.OwningColumn.DataPropertyName = "" Then Exit Sub
            Filtr_Kolumna = DGV.CurrentCell.OwningColumn.DataPropertyName
        End If
        Select Case e.KeyChar
            Case ChrW(Keys.Escape) : Filtr_Tekst = ""
            Case ChrW(Keys.Back) : If Filtr_Tekst <> "" Then Filtr_Tekst = Filtr_Tekst.Remove(Filtr_Tekst.Length - 1)
            Case Else
                ' Other control characters, such as Enter or Tab, go to the grid unhandled.
                If Char.IsControl(e.KeyChar) Then Exit Sub
                Filtr_Tekst &= e.KeyChar
        End Select
        ' Escape and Backspace also refilter and are marked handled, even when the text was
        ' already empty.
        Filtruj()
        e.Handled = True
    End Sub

    ''' <summary>Draws a column's image at the left of its header.</summary>
    Private Sub DGV_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles DGV.CellPainting
        ' Only header cells of data columns are handled. The row-header column (-1) and body cells
        ' paint normally.
        If e.RowIndex <> -1 OrElse e.ColumnIndex < 0 Then Exit Sub
        Dim k = Kolumny.Lista.Find(Function(x) x.SQL_DataColumn_Alias = DGV.Columns(e.ColumnIndex).Name)
        If k Is Nothing OrElse k.DGV_Obraz Is Nothing Then Exit Sub
        ' The whole header is painted first, then the image is drawn at its left, centred
        ' vertically: a 16 px image in a 24 px header goes 4 px below the top. The header text
        ' keeps its own place.
        e.Paint(e.CellBounds, DataGridViewPaintParts.All)
        e.Graphics.DrawImage(k.DGV_Obraz, e.CellBounds.Left + 2, e.CellBounds.Top + (e.CellBounds.Height - k.DGV_Obraz.Height) \ 2)
        ' Handled stops the grid from painting the cell again over the image.
        e.Handled = True
    End Sub

    Public Class JK_Dictionary_DataGridViewRow
        Public Class DataGridViewRow_DataRow_Class
            Public Wiersz_DGV As DataGridViewRow, Wiersz_Danych As DataRow
        End Class
    End Class

    ''' <summary>
    ''' The list order is the order of the grid's columns and of the SELECT list.
    ''' </summary>
    Public Class Kolumny_Class
        Public ReadOnly Lista As New List(Of Kolumna_Class)

        Public Sub AddNew(Kolumna As Kolumna_Class)
            Lista.Add(Kolumna)
        End Sub

        ''' <summary>Changes the parameters given (not Nothing) of the named column, here and in the grid.</summary>
        Public Sub Zmien_Parametry_Kolumny(DGV As DataGridView, Nazwa_Kolumny As String, ColumnHeaderText As Object, ToolTipText As Object,
                                           Display_Format As Object, DomyslnieWidoczna As Object, TylkoDoOdczytu As Object, CellAlignment As Object,
                                           Obraz As Object, WrapMode As Object, Typ_Kolumny As Object, Zablokuj_Pokazanie_Kolumny As Object)
            ' Nazwa_Kolumny must be a registered alias.
            Dim k = Lista.Find(Function(x) x.SQL_DataColumn_Alias = Nazwa_Kolumny)
            ' Each Object argument left Nothing keeps the current setting; any other value is
            ' converted to the field's type.
            If ColumnHeaderText IsNot Nothing Then k.DGV_ColumnHeaderText = ColumnHeaderText
            If ToolTipText IsNot Nothing Then k.DGV_ToolTipText = ToolTipText
            If Display_Format IsNot Nothing Then k.DGV_Display_Format = Display_Format
            If DomyslnieWidoczna IsNot Nothing Then k.DGV_DomyslnieWidoczna = DomyslnieWidoczna
            If TylkoDoOdczytu IsNot Nothing Then k.DGV_TylkoDoOdczytu = TylkoDoOdczytu
            If CellAlignment IsNot Nothing Then k.DGV_CellAlignment = CellAlignment
            If Obraz IsNot Nothing Then k.DGV_Obraz = Obraz
            If WrapMode IsNot Nothing Then k.DGV_WrapMode = WrapMode
            If Typ_Kolumny IsNot Nothing Then k.DGV_Typ_Kolumny = Typ_Kolumny
            If Zablokuj_Pokazanie_Kolumny IsNot Nothing Then k.DGV_Zablokuj_Pokazanie_Kolumny = Zablokuj_Pokazanie_Kolumny
            ' Ustaw reapplies every setting, including Visible from DGV_DomyslnieWidoczna. A
            ' column the user showed or hid from the menu therefore returns to its default
            ' visibility.
            If DGV.Columns.Contains(Nazwa_Kolumny) Then k.Ustaw(DGV.Columns(Nazwa_Kolumny))
        End Sub

        Public Class Kolumna_Class
            Public Enum SQL_DataColumn_Typ_Danych_Enum
                text
            End Enum
            Public DGV_CellAlignment As DataGridViewContentAlignment = DataGridViewContentAlignment.MiddleLeft
            Public DGV_ColumnHeaderText As String = "", DGV_ToolTipText As String = "", DGV_Display_Format As String = ""
            ''' <summary>
            ''' Columns are read-only and visible unless changed.
            ''' </summary>
            Public DGV_DomyslnieWidoczna As Boolean = True, DGV_TylkoDoOdczytu As Boolean = True, DGV_WrapMode As Boolean
            Public DGV_Typ_Kolumny As DGV_Typ_Kolumny_Enum
            ''' <summary>True: the user cannot show the column from the context menu.</summary>
            Public DGV_Zablokuj_Pokazanie_Kolumny As Boolean
            ''' <summary>An image drawn in the column's header.</summary>
            Public DGV_Obraz As Image
            ''' <summary>
            ''' SQL_DataColumn_Select is the SQL expression for the column; SQL_DataColumn_Alias
            ''' names its result, the grid column and its bound property.
            ''' </summary>
            Public SQL_DataColumn_Select As String, SQL_DataColumn_Alias As String
            Public SQL_DataColumn_Typ_Danych As SQL_DataColumn_Typ_Danych_Enum

            ''' <summary>
            ''' This is called by the constructor and by Zmien_Parametry_Kolumny. DGV_Typ_Kolumny,
            ''' DGV_Obraz and DGV_Zablokuj_Pokazanie_Kolumny are not applied here: the image is
            ''' drawn in DGV_CellPainting and the lock is read by the context menu.
            ''' </summary>
            Friend Sub Ustaw(Kolumna As DataGridViewColumn)
                With Kolumna
                    .HeaderText = DGV_ColumnHeaderText
                    .ToolTipText = DGV_ToolTipText
                    .DefaultCellStyle.Format = DGV_Display_Format
                    .DefaultCellStyle.Alignment = DGV_CellAlignment
                    .DefaultCellStyle.WrapMode = If(DGV_WrapMode, DataGridViewTriState.True, DataGridViewTriState.False)
                    .ReadOnly = DGV_TylkoDoOdczytu
                    .Visible = DGV_DomyslnieWidoczna
                End With
            End Sub
        End Class
    End Class
End Class
