''' <summary>
''' Settings, the LOG, the options panel, the automat and the tray.
''' </summary>
Public Class TestyOkien

    ''' <summary>
    ''' Each test gets fresh settings and a fresh company, with demo mode on.
    ''' </summary>
    Public Sub New()
        Przygotuj()
    End Sub

    <Fact>
    Public Sub Ustawienie_ma_domyslna_a_zapisane_przetrwa_ponowna_rejestracje()
        MyApp_Par_Dodatkowe.AddNew("Test", "domyślna", "Testy")
        ' The registered parameter reads back its default, and a name never registered reads as an
        ' empty string.
        Assert.Equal({"domyślna", ""}, {Rejestr_Odczytaj("Test", False), Rejestr_Odczytaj("Nie zarejestrowany", False)})
        Rejestr_Zapisz("Test", "zapisana", False)
        ' A restart registers the parameter again.
        MyApp_Par_Dodatkowe.AddNew("Test", "inna", "Testy")
        Assert.Equal("zapisana", Rejestr_Odczytaj("Test", False))
        ' Registering again neither overwrites the stored value nor adds a second entry.
        Assert.Single(MyApp_Par_Dodatkowe.Parametry, Function(p) p.Nazwa = "Test")
    End Sub

    <Fact>
    Public Sub Blad_importu_trafia_do_LOGu_w_folderze_z_ustawienia()
        _Czy_Wersja_Demo = False
        Dim F As Form1 = Nowa_Form1()
        ' The value is not a number, so the generation fails; it is written after the window
        ' opens, so the test relies on it being read at generation time.
        Rejestr_Zapisz("Na ile dni ustawić ważność rezerwacji zamówienia", "dziesięć", False)
        Assert.True(Wywolaj(F, "Wczytaj_plik_XML_MilaFen_dekoduj_dane", Zamowienie))
        Wywolaj(F, "Button_Zapisz_Click", F, EventArgs.Empty)

        ' Przygotuj set the LOG folder to Folder, and Single requires exactly one log of today
        ' there.
        Assert.Contains(" #CBłąd! ", File.ReadAllText(Directory.GetFiles(Folder, "*_" & Now.ToString("yyyyMMdd") & ".log").Single))
        ' The failure leaves the company without documents.
        Assert.Equal(0, Firma().Tables("Dokumenty").Rows.Count)
    End Sub

    <Fact>
    Public Sub Opcje_pokazuja_ustawienia_i_zapisuja_zmiane()
        Dim F As Form1 = Nowa_Form1()
        F.MainMenuStrip.Items.Cast(Of ToolStripItem).Single(Function(m) m.Text = "Opcje").PerformClick()
        Assert.True(F._Form_Opcje.Visible)
        Dim Wiersze As List(Of DataGridViewRow) = Wszystkie(F._Form_Opcje).OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).ToList
        ' Column 1 holds a setting's name, column 0 its group and column 2 its value.
        Dim Wiersz As Func(Of String, DataGridViewRow) = Function(n) Wiersze.Single(Function(w) w.Cells(1).Value = n)

        Assert.Equal({"ustawienia FTP", "Nagłówek dokumentu", "Połączenie z Optimą"}, {"Adres FTP", "Symbol dokumentu RO", "Firma Optimy"}.Select(Function(n) Wiersz(n).Cells(0).Value))
        ' A setting with fixed choices is edited through a combo box.
        Assert.IsType(Of DataGridViewComboBoxCell)(Wiersz("Importuj pliki z").Cells(2))
        Wiersz("Adres FTP").Cells(2).Value = "ftp://127.0.0.1:2121/"
        Wszystkie(F._Form_Opcje).OfType(Of Button).Single(Function(b) b.Text = "Zapisz").PerformClick()
        ' Zapisz writes the edited cell to the registry.
        Assert.Equal("ftp://127.0.0.1:2121/", Rejestr_Odczytaj("Adres FTP", False))

        Wszystkie(F._Form_Opcje).OfType(Of Button).Single(Function(b) b.Text = "Zamknij").PerformClick()
        Assert.False(F._Form_Opcje.Visible)
    End Sub

    <Fact>
    Public Sub Automat_odlicza_wykonuje_akcje_i_czeka_miedzy_Stop_i_Start()
        Dim F As Form1 = Nowa_Form1()
        Dim A As JK_Automat = F.JK_Automat1
        Dim Ile As Integer = 0
        AddHandler A.WykonajAkcje, Sub() Ile += 1
        ' With a 2 s interval, the countdown reads 2 s and the first action comes within the 5 s
        ' wait.
        Wszystkie(A).OfType(Of NumericUpDown).Single.Value = 2
        Wszystkie(A).OfType(Of Button).Single(Function(b) b.Text = "Start").PerformClick()
        Assert.Contains(Wszystkie(A), Function(c) c.Text = "następny import za 2 s")
        Assert.True(Czekaj(Function() Ile = 1, 5))

        A.Timer_Stop("automat wstrzymany")
        ' Three seconds exceed the 2 s interval, so a tick still firing after Timer_Stop would
        ' have raised the count.
        Czekaj(Function() False, 3)
        Assert.Equal(1, Ile)
        Assert.Contains(Wszystkie(A), Function(c) c.Text = "automat wstrzymany")

        A.Timer_Start()
        Assert.True(Czekaj(Function() Ile = 2, 5))

        ' A closed window's automat stops; left running it would import beside the next window.
        F.Dispose()
        ' Again three seconds, beyond the 2 s interval, give a timer left running time to fire
        ' once more.
        Czekaj(Function() False, 3)
        Assert.Equal(2, Ile)
    End Sub

    <Fact>
    Public Sub Zminimalizowane_okno_schodzi_z_paska_i_wraca_z_zasobnika()
        Dim F As Form1 = Nowa_Form1()
        F.WindowState = FormWindowState.Minimized
        ' Minimising takes the window off the taskbar.
        Assert.True(Czekaj(Function() Not F.ShowInTaskbar, 5))
        ' The tray icon cannot be clicked from a test, so its double-click handler is called
        ' directly with a left-button double click.
        Wywolaj(F, "NotifyIcon1_MouseDoubleClick", F.NotifyIcon1, New MouseEventArgs(MouseButtons.Left, 2, 0, 0, 0))
        ' Mono may report Normal while the window stays iconic; only a restored window becomes the active one.
        Assert.True(Czekaj(Function() Form.ActiveForm Is F, 5) AndAlso F.Visible AndAlso F.WindowState = FormWindowState.Normal AndAlso F.ShowInTaskbar)
    End Sub

End Class
