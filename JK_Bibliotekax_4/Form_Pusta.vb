''' <summary>
''' The base window: a top strip with the "Opcje" button, a bottom strip with the status label and
''' progress bar (both strips hidden until the program shows them), the settings editor and the
''' status window.
''' </summary>
Public Class Form_Pusta
    Inherits Form
    Public SS_Gorny As New StatusStrip With {.Dock = DockStyle.Top, .Visible = False}
    Public SS_Dolny As New StatusStrip With {.Visible = False}
    Public TSL_Status As New ToolStripStatusLabel
    Public TS_ProgressBar As New ToolStripProgressBar With {.Visible = False, .Style = ProgressBarStyle.Marquee}
    Public _Form_Opcje As New Form_Opcje With {.Visible = False}

    ''' <summary>Errors and warnings added since the last Form_Status_Kasuj_Poprzedne_Statusy.</summary>
    Public Form_Status_Bledow, Form_Status_Ostrzezen As Integer
    Private pStatus As Form, pLinie As ListView

    Public Sub New()
        Dim opcje As New ToolStripButton("Opcje")
        AddHandler opcje.Click, Sub() _Form_Opcje.Pokaz()
        SS_Gorny.Items.Add(opcje)
        SS_Dolny.Items.AddRange({TSL_Status, TS_ProgressBar})
        Controls.AddRange({_Form_Opcje, SS_Gorny, SS_Dolny})
    End Sub

    ''' <summary>The status window; closing it hides it and keeps its lines.</summary>
    Public ReadOnly Property Form_Status_Formatka As Form
        Get
            If pStatus Is Nothing OrElse pStatus.IsDisposed Then
                pLinie = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}
                pLinie.Columns.Add("", 640)
                pStatus = New Form With {.Text = Text & " - status", .ClientSize = New Size(660, 300), .Owner = Me}
                pStatus.Controls.Add(pLinie)
                AddHandler pStatus.FormClosing, Sub(s, e)
                                                    If e.CloseReason <> CloseReason.UserClosing Then Exit Sub
                                                    e.Cancel = True
                                                    pStatus.Hide()
                                                End Sub
            End If
            Return pStatus
        End Get
    End Property

    ''' <summary>
    ''' Adds a line and shows the window. "#C" at the start marks an error: red without the mark,
    ''' counted, and logged when JK_Module1._Bledy_Do_Logu is on.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(Opis As String, Opcja_1 As Boolean, Opcja_2 As String, Opcja_3 As Boolean, Opcja_4 As Boolean)
        Dim okno = Form_Status_Formatka
        Dim linia = pLinie.Items.Add(Opis)
        If Opis.StartsWith("#C") Then
            linia.Text = Opis.Substring(2)
            linia.ForeColor = Color.Red
            Form_Status_Bledow += 1
            If _Bledy_Do_Logu Then IO.File.AppendAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, Nazwa_Programu & "_bledy.log"), Now & " " & linia.Text & vbCrLf)
        End If
        linia.EnsureVisible()
        If Not okno.Visible Then okno.Show()
    End Sub

    Public Sub Form_Status_Dodaj_Opis_Debug(Opis As String, Opcja_1 As Boolean, Opcja_2 As String, Opcja_3 As Boolean)
        Form_Status_Dodaj_Opis(Opis, Opcja_1, Opcja_2, Opcja_3, True)
    End Sub

    Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
        If pLinie IsNot Nothing Then pLinie.Items.Clear()
        Form_Status_Bledow = 0
        Form_Status_Ostrzezen = 0
    End Sub

    ''' <summary>True: the window is busy (wait cursor).</summary>
    Public Sub JK_Powiedz(Zajety As Boolean)
        Cursor = If(Zajety, Cursors.WaitCursor, Cursors.Default)
    End Sub

    ''' <summary>Does nothing: a place for a breakpoint.</summary>
    Public Sub oo()
    End Sub
End Class

''' <summary>The settings editor: every setting registered with MyApp_Par_Dodatkowe.AddNew, saved through JK_Rejestry.</summary>
Public Class Form_Opcje
    Inherits UserControl
    Public ReadOnly Tabela As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoScroll = True}
    Public ReadOnly Button_Zapisz As New Button With {.Text = "Zapisz"}
    Private ReadOnly Button_Anuluj As New Button With {.Text = "Anuluj"}

    Public Sub New()
        BorderStyle = BorderStyle.FixedSingle
        Size = New Size(600, 190)
        Dim przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
        przyciski.Controls.AddRange({Button_Anuluj, Button_Zapisz})
        Controls.AddRange({Tabela, przyciski})
        AddHandler Button_Zapisz.Click, AddressOf Zapisz
        AddHandler Button_Anuluj.Click, Sub() Visible = False
    End Sub

    ''' <summary>Fills the editor with the settings and their current values and shows it in front.</summary>
    Public Sub Pokaz()
        Tabela.Controls.Clear()
        For Each p In MyApp_Par_Dodatkowe.Lista
            Dim wartosc As String = Rejestr_Odczytaj(p.Nazwa, False).ToString
            Dim edytor As Control
            If p.Typ = JK_Struktury.MyApp_Par_Dodatkowe_Class.Par_Dodatkowy.MyApp_Par_Dodatkowe_Enum_Typ_Elementow.Przełącznik Then
                Dim lista As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
                lista.Items.AddRange(p.Wartosci)
                lista.SelectedIndex = Array.IndexOf(p.Wartosci, wartosc)
                edytor = lista
            Else
                edytor = New TextBox With {.Text = wartosc}
            End If
            edytor.Tag = p.Nazwa
            edytor.Width = 260
            Tabela.Controls.Add(New Label With {.Text = p.Nazwa, .AutoSize = True})
            Tabela.Controls.Add(edytor)
        Next
        Visible = True
        BringToFront()
    End Sub

    Private Sub Zapisz()
        For Each c As Control In Tabela.Controls
            If c.Tag IsNot Nothing Then Rejestr_Zapisz(c.Tag, c.Text)
        Next
        Visible = False
    End Sub
End Class
