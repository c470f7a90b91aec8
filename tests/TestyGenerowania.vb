''' <summary>
''' The read job and the generate job ("Rozpocznij import") through Form1.
''' </summary>
Public Class TestyGenerowania

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts with fresh settings, a fresh
    ''' TEST company copied from DEMO and demo mode on; tests that expect saved documents switch
    ''' demo mode off first.
    ''' </summary>
    Public Sub New()
        Przygotuj()
    End Sub

    ''' <summary>
    ''' Calls the private read and the click handler through reflection, then reads the company file
    ''' back from disk, so the result holds only what the stub's Save wrote there.
    ''' </summary>
    Private Function Generuj(F As Form1, Plik As String) As DataSet
        Assert.True(Wywolaj(F, "Wczytaj_plik_XML_MilaFen_dekoduj_dane", Plik))
        Wywolaj(F, "Button_Zapisz_Click", F, EventArgs.Empty)
        Return Firma()
    End Function

    <Fact>
    Public Sub Odczyt_pliku_daje_dokumenty_z_danymi()
        Dim F As Form1 = Nowa_Form1()
        Assert.True(Wywolaj(F, "Wczytaj_plik_XML_MilaFen_dekoduj_dane", Zamowienie))

        Dim D As List(Of JK_Struktury.Dokument_HA_Class) = GenerujDokumenty_RO._Dokumenty_HA.Dokumenty_HA
        Assert.Equal(3, D.Count)
        ' The file holds three entries, two with the same order number ZAM/7; the generation test
        ' shows those two joined into one RO document.
        Assert.Equal({"ZAM/7", "ZAM/7", "ZAM/8"}, D.Select(Function(x) x.NumerPelny))
        With D(0)
            Assert.Equal({#12/1/2026#, #12/2/2026#, #12/15/2026#}, {.Data_Wystawienia, .Data_Operacji, .Termin})
            Assert.Equal({"gotówka", "EUR"}, {.FormaPlat, .Waluta})
            ' 23 is 23% of the net 100, the rate of the first position, and 123 is their sum.
            Assert.Equal({100.0, 23.0, 123.0}, {.RazemNetto, .RazemVAT, .RazemBrutto})
            Assert.Equal({"Alfa Sp. z o.o.", "Polna 1", "00-001", "Warszawa", "PL", "5250001009"},
                         {.Platnik.Nazwa1, .Platnik.Adres.Ulica, .Platnik.Adres.KodPocztowy, .Platnik.Adres.Miasto, .Platnik.NipKraj, .Platnik.Nip})
            Assert.Equal({"KUBEK", "Kubek", "5901234123457", "Jasny grawer", "SZT"}, {.Pozycje(0).KodTowaru, .Pozycje(0).Nazwa, .Pozycje(0).EAN, .Pozycje(0).Opis, .Pozycje(0).JM})
            Assert.Equal({2.0, 12.3, 23.0, 2.0}, {.Pozycje(0).Ilosc, .Pozycje(0).CenaT, .Pozycje(0).StawkaVAT, .Pozycje(0).StawkaVAT_FLAGA})
            ' ToString follows the current culture, so these strings expect a comma as the decimal
            ' separator.
            Assert.Equal({"szt", "1,5", "20,5", "1"}, {.Pozycje(1).JM, .Pozycje(1).Ilosc.ToString, .Pozycje(1).CenaT.ToString, .Pozycje(1).StawkaVAT_FLAGA.ToString})
        End With
        Assert.Equal("LITR", D(1).Pozycje(0).JM)
    End Sub

    <Fact>
    Public Sub Uszkodzony_plik_daje_False_i_komunikat_z_przyciskiem_Zamknij()
        Dim Plik As String = Path.Combine(Folder, "zly.xml")
        ' The text is cut off inside the header, so it is not well-formed XML.
        File.WriteAllText(Plik, "<DOKUMENTY><DOKUMENT><NAGLOWEK>")
        Dim F As Form1 = Nowa_Form1()
        ' Optima reports the error, then the reader reports the failed decoding.
        Dim Przyciski As List(Of String) = Odpowiedz("JK_Komunikat", "Zamknij", Ile:=2)
        Assert.False(Wywolaj(F, "Wczytaj_plik_XML_MilaFen_dekoduj_dane", Plik))
        ' Przyciski gathers every button of each window answered, so two single entries show that
        ' both messages offered only Zamknij.
        Assert.Equal({"Zamknij", "Zamknij"}, Przyciski)
        ' The field is shared and an earlier test may have filled it, so this checks that a failed
        ' read leaves it Nothing.
        Assert.Null(GenerujDokumenty_RO._Dokumenty_HA)
    End Sub

    <Fact>
    Public Sub Generowanie_zapisuje_dwa_dokumenty_RO()
        ' Przygotuj turns demo mode on, and in demo mode nothing is saved.
        _Czy_Wersja_Demo = False
        Dim Dane As DataSet = Generuj(Nowa_Form1(), Zamowienie)

        ' The empty filter selects all rows, sorted by Id.
        Dim Dok As DataRow() = Dane.Tables("Dokumenty").Select("", "Id")
        Assert.Equal(2, Dok.Length)
        ' Save numbers a new document one past the rows already holding RO/…/2026, so the first
        ' gets 1 and the second, whose count includes the first, gets 2; WalutaSymbol and
        ' FormaPlatnosciNazwa are read-only properties that the stub still writes into the columns
        ' of the same caption.
        Assert.Equal({"RO/1/2026", "ZAM/7", "ALFA", "!NIEOKREŚLONY!", "EUR", "gotówka", "1"},
                     {Dok(0)("NumerPelny"), Dok(0)("NumerObcy"), Dok(0)("PodmiotKod"), Dok(0)("OdbiorcaKod"), Dok(0)("WalutaSymbol"), Dok(0)("FormaPlatnosciNazwa"), Dok(0)("Bufor").ToString})
        Assert.Equal({"RO/2/2026", "ZAM/8", "123456789", "PLN", "przelew", "10"},
                     {Dok(1)("NumerPelny"), Dok(1)("NumerObcy"), Dok(1)("PodmiotKod"), Dok(1)("WalutaSymbol"), Dok(1)("FormaPlatnosciNazwa"), Dok(1)("Export").ToString})
        ' Issued on the file's date, valid for the default 10 days.
        Assert.Equal({#12/1/2026#, #12/11/2026#}, {Dok(0)("DataWys"), Dok(0)("Termin")})

        ' The filter names a column of the file, while the stub maps properties by caption;
        ' 123456789 is the code the second document carries as PodmiotKod.
        Dim Nowy As DataRow = Dane.Tables("Kontrahenci").Select("Knt_Kod = '123456789'").Single
        ' Adres_Miasto is the caption the stub gives to Miasto of the Adres property.
        Assert.Equal({"DE", "Müller GmbH", "Berlin", "10"}, {Nowy("NipKraj"), Nowy("Nazwa1"), Nowy("Adres_Miasto"), Nowy("Export").ToString})

        Dim Elementy As DataRow() = Dane.Tables("Elementy").Select("", "DokId, Lp")
        ' Document 1 holds the positions of both ZAM/7 entries, with DESKA coming from the second;
        ' the numbers print with the current culture's comma.
        Assert.Equal({"1:KUBEK:2:SZT:12,3", "1:TALERZ:1,5:szt:20,5", "1:DESKA:3:LITR:0", "2:KUBEK:1:szt:12,3"},
                     Elementy.Select(Function(e) e("DokId") & ":" & e("TowarKod") & ":" & e("Ilosc") & ":" & e("JM") & ":" & e("CenaT")))
        ' Lp 0 selects document attributes, one for each document.
        Assert.Equal({"1:Aplikacja", "2:Aplikacja"}, Dane.Tables("Atrybuty").Select("Lp = 0", "DokId").Select(Function(a) a("DokId").ToString & ":" & a("Kod").ToString))
    End Sub

    <Fact>
    Public Sub Wersja_demo_nie_zapisuje_niczego()
        Dim Dane As DataSet = Generuj(Nowa_Form1(), Zamowienie)
        Assert.Equal(0, Dane.Tables("Dokumenty").Rows.Count)
        ' Single requires the demo warning to be the only status line.
        Dim Linia As ListViewItem = Statusy().Single
        Assert.Equal({"Wersja DEMO NIE zapisuje dokumentów do Optimy!", "Red"}, {Linia.Text, Linia.ForeColor.Name})
    End Sub

    <Fact>
    Public Sub Zamowienie_bez_towaru_nie_jest_zapisane()
        _Czy_Wersja_Demo = False
        Dim Plik As String = Path.Combine(Folder, "brak.xml")
        ' DESKA sits in the second ZAM/7 entry, yet the whole merged ZAM/7 document is dropped,
        ' including the first entry's KUBEK and TALERZ, and only ZAM/8 is saved.
        File.WriteAllText(Plik, File.ReadAllText(Zamowienie).Replace("<KOD>DESKA</KOD>", "<KOD>BRAK</KOD>"))
        Dim Dane As DataSet = Generuj(Nowa_Form1(), Plik)

        Assert.Equal({"ZAM/8"}, Dane.Tables("Dokumenty").Rows.Cast(Of DataRow).Select(Function(d) d("NumerObcy")))
        Assert.Contains(Statusy(), Function(l) l.Text = "Nie znaleziono towaru: BRAK (EAN: )" AndAlso l.ForeColor = Drawing.Color.Red)
    End Sub

    <Fact>
    Public Sub Ponowny_import_tego_samego_pliku_nic_nie_dodaje()
        _Czy_Wersja_Demo = False
        Dim F As Form1 = Nowa_Form1()
        Generuj(F, Zamowienie)
        Dim Dane As DataSet = Generuj(F, Zamowienie)

        ' The second run adds nothing, so only the two documents of the first run remain.
        Assert.Equal(2, Dane.Tables("Dokumenty").Rows.Count)
        ' One red line for each entry dropped: ZAM/7 twice, ZAM/8 once.
        Assert.Equal(3, Statusy().Where(Function(l) l.Text.StartsWith("Zamówienie ZAM/") AndAlso l.Text.EndsWith("jest już w Optimie (RO), pomijam.")).Count)
    End Sub

End Class
