' Reads XML sales documents, turns them into document objects in the shared
' GenerujDokumenty_RO._Dokumenty_HA collection and passes that collection to
' GenerujDokumenty_RO.Generuj_Dokumenty_RO1. Files arrive from a manual open dialog or from the
' JK_Automat1 timer job, which, depending on a stored setting, either downloads them from an FTP
' server or takes them from a local folder. Every file follows the same path: text clean-up, a
' trial XML load, parsing into a freshly created collection, then generation. After a successful
' generation the source file is moved into an "imported" folder, and the FTP path can also delete
' old imported files by age. The timer job pauses its timer while it works and restarts it when it
' finishes.
Imports JK_Bibliotekax_4.Form_Pusta_Module
Imports JK_Bibliotekax_4.Module_JK_Funkcje
Imports JK_Bibliotekax_4.Module_JK_Import
Imports JK_Bibliotekax_4.Module_JK_Tabele
Imports JK_Bibliotekax_4.Module_JK_Licencja
Imports System.Xml
Imports JK_Bibliotekax_4.JK_Module1
Imports System.Net
Imports System.Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports JK_Bibliotekax_4.JK_Form_Mapowanie_Module
Imports JK_Bibliotekax_4.Module_Komunikat
Imports JK_Bibliotekax_4.JK_Rejestry
Imports JK_Bibliotekax_4.Module_LOG
Imports JK_Bibliotekax_4.Module_Form_Status
Imports JK_Bibliotekax_4.JK_Module_Optima
Imports JK_Bibliotekax_4.JK_Struktury
Imports JK_Bibliotekax_4.JK_Funkcje_Graficzne
Imports System

Public Class Form1
#Region "Zmienne"
    Public __czas As Long
#End Region
    ''' <summary>
    ''' Stays True until the last line of Form1_Load.
    ''' </summary>
    Public _load As Boolean = True
    ''' <summary>
    ''' Writes a time-derived value under "Parametry2", clears the status label and wires the timer
    ''' action before marking loading as finished.
    ''' </summary>
    Private Sub Form1_Load(sender As System.Object, e As System.EventArgs) Handles Me.Load
        _Czy_Wersja_Demo = _Czy_Wersja_Demo
        Rejestr_Zapisz("Parametry2", JK_Kr(JK_Kr(Now.ToString & 12345, True, ""), True, ""), False)
        TSL_Status.Text = ""

        ' The stored source is compared trimmed and case-insensitively, and any value other than
        ' "z FTP" selects the folder import.
        If Rejestr_Odczytaj("Importuj pliki z", False).ToString.Trim.ToUpper = "z FTP".ToUpper Then
            ' The handler is attached only here, once per load, so each tick of JK_Automat1 runs
            ' the routine chosen at load time. A later change of the setting takes effect only
            ' after the form loads again.
            AddHandler JK_Automat1.WykonajAkcje, Sub() Importuj_z_FTP()
        Else
            AddHandler JK_Automat1.WykonajAkcje, Sub() Importuj_z_Folderu()
        End If

        _load = False
    End Sub

    ' -------------------------------------------------------------------------------------------
    ' Inicjacja Formy
    ' -------------------------------------------------------------------------------------------
    Public Sub New()
        InitializeComponent()
        'Początek

        Call GenerujDokumenty_RO.MyApp_Par_Dodatkowe_dodaj_parametry_KNF_Generuj_Dokumenty_RO()

        ' Parametry dodatkowe
        MyApp_Par_Dodatkowe.AddNew("Importuj pliki z", "z FTP", "Import plików", New String() {"z FTP", "z Folderu"}, Nothing)

        ' The "ustawienia FTP" group is read by Importuj_z_FTP and the "ustawienia Folderu" group
        ' by Importuj_z_Folderu. Where a string array is passed, it holds the values offered for
        ' that setting.
        MyApp_Par_Dodatkowe.AddNew("Katalog plików na dysku", "c:\", "ustawienia FTP", Nothing, Nothing)
        ' Used on the server as a prefix in the RENAME target and the clean-up URL, so it is a
        ' folder relative to the FTP address, not a local path.
        MyApp_Par_Dodatkowe.AddNew("Nazwa folderu dla zaimportowanych plików", "Wczytane", "ustawienia FTP", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Adres FTP", "ftp://ftp.example", "ustawienia FTP", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Użytkownik FTP", "xxx", "ustawienia FTP", Nothing, Nothing)
        MyApp_Par_Dodatkowe.AddNew("Hasło FTP", "xxx", "ustawienia FTP", Nothing, Nothing)
        ' Only "Tak" (compared as "TAK" after trimming) turns active mode on. Any other value
        ' leaves the request passive.
        MyApp_Par_Dodatkowe.AddNew("FTP active <Tak/Nie>", "Nie", "ustawienia FTP", New String() {"Tak", "Nie"}, Nothing)
        ' Read back as a string and converted to the request Timeout in milliseconds. A
        ' non-numeric value throws inside the import's Try and ends that run.
        MyApp_Par_Dodatkowe.AddNew("FTP Timeout (ms)", "120000", "ustawienia FTP", Nothing, Nothing)

        MyApp_Par_Dodatkowe.AddNew("Folder plików na dysku", "c:\", "ustawienia Folderu", Nothing, Nothing)
        ' Joined directly after the source folder, so imported files are moved into a subfolder of
        ' it.
        MyApp_Par_Dodatkowe.AddNew("Folder (nazwa) dla zaimportowanych plików", "Wczytane", "ustawienia Folderu", Nothing, Nothing)

        ' Used only by the FTP import. Any value other than "Nie kasuj" is later converted to a
        ' number of days.
        MyApp_Par_Dodatkowe.AddNew("Kasuj zaimportowane pliki starsze niż ilość dni:", "Nie kasuj", "ustawienia FTP", New String() {"Nie kasuj", "1", "2", "3", "5", "10"}, Nothing)


        _Bledy_Do_Statusu = True
        _Bledy_Do_Komunikatu = False

        ' Ustal_Connection leaves its verdict in the form's Tag. When it is False, End stops the
        ' whole application before the form is ever shown.
        Call Ustal_Connection(Me, "KB;KP", True)
        If Me.Tag = False Then End

        'Koniec
    End Sub

#Region "Obsługa przycisków"
    ''' <summary>
    ''' Enables saving only when a file was chosen and parsed without error, so this button never
    ''' starts generation on a failed or empty read.
    ''' </summary>
    Private Sub Button_Wczytaj_Click(sender As System.Object, _
                                     e As System.EventArgs) Handles Button_Wczytaj.Click


        If Wczytaj_plik_XML_MilaFen() Then
            Button_Zapisz.Enabled = True
        Else
            Button_Zapisz.Enabled = False
        End If

        ' Brings focus back to the form after the modal file dialog.
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Runs generation on whatever the last successful read put into the shared collection. The
    ''' group box is disabled for the duration and re-enabled on both the normal and the error path.
    ''' The save button is always disabled afterwards, so the same set is not generated twice
    ''' without a new read.
    ''' </summary>
    Private Sub Button_Zapisz_Click(sender As System.Object, _
                                    e As System.EventArgs) Handles Button_Zapisz.Click
        Try
            GroupBox3.Enabled = False

            ' The session variable is reset before every generation run.
            JK_OPT_Sesja = Nothing

            JK_Powiedz(True)
            Call GenerujDokumenty_RO.Generuj_Dokumenty_RO1(Me)
            JK_Powiedz(False)

            GroupBox3.Enabled = True
        Catch ex As Exception
            ' The error goes only to the log whose path setting is named in the last argument. No
            ' message box is shown.
            LOG_Zapisz_do_LOGu("Błąd! (Button_Zapisz_Click) => " & ex.Message, "", "Ścieżka do plików LOG")
            JK_Powiedz(False)
            GroupBox3.Enabled = True
        End Try
        Button_Zapisz.Enabled = False

    End Sub
#End Region

#Region "IMPORT MilaFen"
    ''' <summary>
    ''' Cancel is detected by comparing the dialog's file name with the preset "*.xml". If the name
    ''' is unchanged, nothing was picked, because "*" cannot appear in a real Windows file name.
    ''' </summary>
    Private Function Wczytaj_plik_XML_MilaFen() As Boolean
        Dim Filter As String = "Plik XML|*.xml"
        Dim FileName As String = "*.xml"

        OpenFileDialog1.Filter = Filter
        OpenFileDialog1.FileName = FileName

        OpenFileDialog1.ShowDialog()
        ' Repaints the form after the dialog closes, before the slower read starts.
        Me.Refresh()
        If OpenFileDialog1.FileName <> FileName Then
            Return Wczytaj_plik_XML_MilaFen_dekoduj_dane(OpenFileDialog1.FileName)
        Else
            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.Uwaga_24x24, "Nie wybrano pliku do wczytania!", False, False)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads the file as text, strips entity fragments and broken markup, tries a load, then parses
    ''' into a new shared collection. Returns True only when the parser succeeds. On failure it
    ''' shows a message box and sets the collection to Nothing.
    ''' </summary>
    Private Function Wczytaj_plik_XML_MilaFen_dekoduj_dane(ByVal Plik As String) As Boolean
        Form_Status_Dodaj_Opis("Odczyt pliku: " & Plik & " ...", False, "", False, False)

        TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.STOPY_16x16, "Odczyt pliku...", False, False)


        ' Lets the status text paint before the blocking read.
        Application.DoEvents()
        Dim XmlTekst As String = ""
        Dim Encod_Win_Teksty As Encoding = Encoding.Default
        ' Without a byte-order mark the text is decoded with the system's default ANSI code page.
        ' An unreadable or missing file throws out of this function to its caller.
        Dim myStreamReader As StreamReader = New StreamReader(Plik, Encod_Win_Teksty)

        XmlTekst = myStreamReader.ReadToEnd
        myStreamReader.Close()

        TSL_Status_Ustaw_Ikone(My.Resources.STOPY_16x16, False, False)

        ' Order matters: the full "&amp;" is removed before its tail "amp;", which clears
        ' leftovers whose "&" is missing.
        XmlTekst = XmlTekst.Replace("&amp;", "")
        XmlTekst = XmlTekst.Replace("amp;", "")
        ' Same two-step removal as above, for the non-breaking-space entity.
        XmlTekst = XmlTekst.Replace("&nbsp;", "")
        XmlTekst = XmlTekst.Replace("nbsp;", "")
        ' Replaces malformed double-bracket tags with a <typ_graweru> element. This must run
        ' before the "&lt;"/"&gt;" stripping below.
        XmlTekst = XmlTekst.Replace("<<a href=""/typ-graweru/"" target=""_blank"" title=""Potrzebujesz więcej informacji?"">  Czytaj więcej...</a>>Ciemny grawer</<a href=""/typ-graweru/"" target=""_blank"" title=""Potrzebujesz więcej informacji?"">  Czytaj więcej...</a>>", "<typ_graweru>Ciemny grawer</typ_graweru>")
        XmlTekst = XmlTekst.Replace("<<a href=""/typ-graweru/"" target=""_blank"" title=""Potrzebujesz więcej informacji?"">  Czytaj więcej...</a>>Jasny grawer</<a href=""/typ-graweru/"" target=""_blank"" title=""Potrzebujesz więcej informacji?"">  Czytaj więcej...</a>>", "<typ_graweru>Jasny grawer</typ_graweru>")
        XmlTekst = XmlTekst.Replace("<<a href=""/typ-graweru/"" target=""_blank"" title=""Potrzebujesz więcej informacji?"">  Czytaj więcej...</a>/>", "")

        ' Numeric character references are removed the same way: the full form first, then the
        ' form without "&".
        XmlTekst = XmlTekst.Replace("&#122;", "")
        XmlTekst = XmlTekst.Replace("#122;", "")
        XmlTekst = XmlTekst.Replace("&#322;", "")
        XmlTekst = XmlTekst.Replace("#322;", "")

        ' "&lt;/" must go before "&lt;", and "/&gt;" before "&gt;". Otherwise a stray "/" is left
        ' in the text.
        XmlTekst = XmlTekst.Replace("&lt;/", "")
        XmlTekst = XmlTekst.Replace("&lt;", "")
        XmlTekst = XmlTekst.Replace("/&gt;", "")
        XmlTekst = XmlTekst.Replace("&gt;", "")
        ' Runs after all entity removals, so it also catches "</>" sequences they leave behind.
        XmlTekst = XmlTekst.Replace("</>", "")


#Region "Sprawdź strukturę pliku Xml"
        ' Trial load of the cleaned text. A failure only reaches oo() and does not stop the
        ' method, because the parser loads the same text again and reports the error itself.
        Try
            Dim xmlTest As New System.Xml.XmlDocument
            ' With no resolver, LoadXml fetches no external DTDs or entities.
            xmlTest.XmlResolver = Nothing
            xmlTest.LoadXml(XmlTekst)
        Catch ex As Exception
            oo()
        End Try
        TSL_Status_Ustaw_Ikone(My.Resources.STOPY_16x16, False, False)
#End Region
#Region "Czyść dane"
        ' The shared collection is replaced before parsing, so documents from an earlier file
        ' never mix with this one. The parser appends to it through AddNew.
        GenerujDokumenty_RO._Dokumenty_HA = New Dokumenty_HA_Class
        TSL_Status_Ustaw_Ikone(My.Resources.STOPY_16x16, False, False)
#End Region
        Try
            ' Called in normal mode, so it returns True whenever the XML loads and is walked
            ' without an exception, even if no DOKUMENT or POZYCJA was found.
            If Optima(XmlTekst, False) Then
                TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_ZIELONA_32x32, "Odczytano plik.", False, False)
                Form_Status_Dodaj_Opis("#ZOdczytano plik.", False, "", False, False)
                Return True
            Else
                TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_CZERWONA_32x32, "Odczyt pliku z błędami!", False, False)
                JK_Komunikat(_Tlo._White,
                             _Ikona._PZM_Error_32x32,
                             "",
                             "Błąd dekodowania danych pliku XML",
                             "",
                             _Button_Ikona._Zamknij_16x16,
                             "",
                             _Button_Ikona._Brak,
                             True,
                             -1,
                             DialogResult.OK,
                             -1,
                             "",
                             _Button_Ikona._Brak,
                             Nothing)

                ' The collection is set to Nothing rather than left half filled. Code reading it
                ' must expect Nothing until the next successful read.
                GenerujDokumenty_RO._Dokumenty_HA = Nothing
                Return False
            End If
        Catch ex As Exception
            TSL_Status_Ustaw_IkoneTekst(Me, My.Resources.META_CZERWONA_32x32, "Odczyt pliku z błędami!", False, False)
            JK_Komunikat(_Tlo._White,
                         _Ikona._PZM_Error_32x32,
                         "Błąd struktury XML",
                         "Błąd struktury XML " & ex.Message,
                         "",
                         _Button_Ikona._Zamknij_16x16,
                         "",
                         _Button_Ikona._Brak,
                         True,
                         -1,
                         DialogResult.OK,
                         -1,
                         "",
                         _Button_Ikona._Brak,
                         Nothing)

            GenerujDokumenty_RO._Dokumenty_HA = Nothing
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Parses XML text and appends one Dokument_HA_Class per DOKUMENT element found under the root
    ''' to the shared collection, filling the header from NAGLOWEK and the items from POZYCJE.
    ''' Element names are matched case-insensitively, and unknown names are ignored or only reach
    ''' oo(). With Czy_Test False it returns True whenever no exception occurs. With Czy_Test True
    ''' it returns True only if at least one POZYCJA was read, and no message boxes appear. Any
    ''' exception makes the whole call return False.
    ''' </summary>
    Function Optima(ByVal dok As String, Optional ByVal Czy_Test As Boolean = False) As Boolean

        Dim _Czy_Wczytano_pozycje As Boolean = False

        Dim Dokument As Dokument_HA_Class = Nothing

        Try
#Region "Odczyt z pliku XML"

            Dim doc As New Xml.XmlDocument
            doc.XmlResolver = Nothing
            doc.LoadXml(dok)
            Try
#Region "Akcje i dekodowanie"

                Dim Xml_p As XmlElement
                Dim Xml_s As XmlElement
                Dim Xml_param As XmlElement

                ' Every inner For Each casts children to XmlElement. A comment or text node among
                ' the elements therefore throws InvalidCastException, which lands in the inner
                ' Catch and fails the file.
                For Each node As Object In doc
                    If TypeOf node Is Xml.XmlElement Then

                        For Each Xml_element As XmlElement In node
                            If Xml_element.Name.ToUpper = "DOKUMENT".ToUpper Then
                                Dokument = New Dokument_HA_Class

                                For Each Xml_s In Xml_element
                                    If Xml_s.Name.ToUpper = "NAGLOWEK".ToUpper Then
                                        For Each Xml_param In Xml_s
                                            Select Case Xml_param.Name.ToUpper
                                                Case "DATA_WYSTAWIENIA".ToUpper
                                                    ' CType from String to Date uses the current
                                                    ' culture. A date text the machine's regional
                                                    ' settings cannot read throws and fails the file.
                                                    Dokument.Data_Wystawienia = CType(Xml_param.InnerText.Trim, Date)
                                                Case "DATA_DOKUMENTU".ToUpper
                                                    Dokument.Data_Operacji = CType(Xml_param.InnerText.Trim, Date)
                                                Case "NUMER_PELNY".ToUpper
                                                    Dokument.NumerPelny = Xml_param.InnerText.Trim
                                                Case Else
                                            End Select

                                            ' PLATNOSC, WALUTA, KWOTY and PLATNIK have no case in
                                            ' the Select above, so each header child is handled by
                                            ' at most one branch.
                                            If Xml_param.Name.ToUpper = "PLATNOSC".ToUpper Then
                                                For Each Xml_s_1 As XmlElement In Xml_param
                                                    Select Case Xml_s_1.Name.ToUpper
                                                        Case "TERMIN".ToUpper
                                                            Dokument.Termin = CType(Xml_s_1.InnerText.Trim, Date)
                                                        Case "FORMA".ToUpper
                                                            Dokument.FormaPlat = Xml_s_1.InnerText.Trim
                                                        Case Else
                                                    End Select
                                                Next
                                            End If

                                            If Xml_param.Name.ToUpper = "WALUTA".ToUpper Then
                                                For Each Xml_s_1 As XmlElement In Xml_param
                                                    Select Case Xml_s_1.Name.ToUpper
                                                        Case "SYMBOL".ToUpper
                                                            Dokument.Waluta = Xml_s_1.InnerText.Trim
                                                        Case Else
                                                    End Select
                                                Next
                                            End If

                                            If Xml_param.Name.ToUpper = "KWOTY".ToUpper Then
                                                For Each Xml_s_1 As XmlElement In Xml_param
                                                    Select Case Xml_s_1.Name.ToUpper
                                                        Case "RAZEM_NETTO_WAL".ToUpper
                                                            ' The dot is turned into a comma before conversion.
                                                            ' Under a comma-decimal culture, "1234.50" becomes
                                                            ' "1234,50" and converts to 1234.5.
                                                            Dokument.RazemNetto = CType(Xml_s_1.InnerText.Trim.Replace(".", ","), Double)
                                                        Case "RAZEM_VAT".ToUpper
                                                            Dokument.RazemVAT = CType(Xml_s_1.InnerText.Trim.Replace(".", ","), Double)
                                                        Case "RAZEM_BRUTTO".ToUpper
                                                            Dokument.RazemBrutto = CType(Xml_s_1.InnerText.Trim.Replace(".", ","), Double)
                                                        Case Else
                                                    End Select
                                                Next
                                            End If

                                            If Xml_param.Name.ToUpper = "PLATNIK".ToUpper Then
                                                For Each Xml_s_1 As XmlElement In Xml_param
                                                    Select Case Xml_s_1.Name.ToUpper
                                                        Case "NAZWA".ToUpper
                                                            Dokument.Platnik.Nazwa1 = Xml_s_1.InnerText.Trim
                                                        Case "ADRES".ToUpper
                                                            For Each Xml_s_2_Adres As XmlElement In Xml_s_1
                                                                Select Case Xml_s_2_Adres.Name.ToUpper
                                                                    Case "ULICA".ToUpper
                                                                        Dokument.Platnik.Adres.Ulica = Xml_s_2_Adres.InnerText.Trim
                                                                    Case "KOD_POCZTOWY".ToUpper
                                                                        Dokument.Platnik.Adres.KodPocztowy = Xml_s_2_Adres.InnerText.Trim
                                                                    Case "MIASTO".ToUpper
                                                                        Dokument.Platnik.Adres.Miasto = Xml_s_2_Adres.InnerText.Trim
                                                                    ' Unknown address parts, and unknown payer parts
                                                                    ' below, only reach oo() and are otherwise skipped.
                                                                    Case Else
                                                                        oo()
                                                                End Select
                                                            Next
                                                        Case "NIP".ToUpper
                                                            ' Spaces and hyphens are stripped first, so "PL
                                                            ' 12-34" arrives as "PL1234". Splitting off the
                                                            ' country is left to the Platnik object.
                                                            Dokument.Platnik.NIP_rozbij_na_NIP_i_kraj(Xml_s_1.InnerText.Trim.Replace(" ", "").Replace("-", ""))
                                                        Case Else
                                                            oo()
                                                    End Select
                                                Next
                                            End If
                                        Next
                                    End If

                                    If Xml_s.Name.ToUpper = "POZYCJE".ToUpper Then
                                        For Each Xml_p In Xml_s
                                            If Xml_p.Name.ToUpper = "POZYCJA".ToUpper Then

                                                ' A new item is built for each POZYCJA and added
                                                ' even if none of its children are recognised. An
                                                ' empty POZYCJA still counts as a read item in test
                                                ' mode.
                                                Dim _Pozycja_HA = New Dokument_HA_Class.Pozycja_HA()

                                                For Each Xml_p_1 As XmlElement In Xml_p
                                                    Select Case Xml_p_1.Name.ToUpper
                                                        Case "ILOSC".ToUpper
                                                            _Pozycja_HA.Ilosc = CType(Xml_p_1.InnerText.Trim.Replace(".", ","), Double)
                                                        Case "JM".ToUpper
                                                            ' The unit text goes through the shared mapping
                                                            ' helper with a default, a setting name and a
                                                            ' default mapping. Its result, not the raw text, is
                                                            ' stored.
                                                            _Pozycja_HA.JM = Oddaj_Mapowanie_JM(Xml_p_1.InnerText.Trim, "szt", "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>", "PCE^SZT#L^LITR#L.^LITR", False)
                                                        Case "TOWAR".ToUpper
                                                            For Each Xml_p_1_t As XmlElement In Xml_p_1
                                                                Select Case Xml_p_1_t.Name.ToUpper
                                                                    Case "KOD".ToUpper
                                                                        _Pozycja_HA.KodTowaru = Xml_p_1_t.InnerText.Trim
                                                                    Case "NAZWA".ToUpper
                                                                        _Pozycja_HA.Nazwa = Xml_p_1_t.InnerText.Trim
                                                                    Case "EAN".ToUpper
                                                                        _Pozycja_HA.EAN = Xml_p_1_t.InnerText.Trim
                                                                    Case "OPIS".ToUpper
                                                                        _Pozycja_HA.Opis = Xml_p_1_t.InnerText.Trim
                                                                End Select
                                                            Next

                                                        Case "STAWKA_VAT".ToUpper
                                                            For Each Xml_p_1_Stawka As XmlElement In Xml_p_1
                                                                Select Case Xml_p_1_Stawka.Name.ToUpper
                                                                    Case "STAWKA".ToUpper
                                                                        _Pozycja_HA.StawkaVAT = CType(Xml_p_1_Stawka.InnerText.Trim.Replace(".", ","), Double)
                                                                        ' The VAT flag is derived right after the rate is
                                                                        ' set, so the two always match for parsed items.
                                                                        _Pozycja_HA.StawkaVAT_FLAGA = _Pozycja_HA.Sprawdz_Flage_VAT(_Pozycja_HA.StawkaVAT)
                                                                End Select
                                                            Next
                                                        Case "CENY".ToUpper
                                                            For Each Xml_p_1_t As XmlElement In Xml_p_1
                                                                Select Case Xml_p_1_t.Name.ToUpper
                                                                    ' Both price names write the same field. When both
                                                                    ' are present, the one that appears later in the
                                                                    ' item wins.
                                                                    Case "PO_RABACIE_PLN".ToUpper,
                                                                        "POCZATKOWA_WAL_CENNIKA".ToUpper

                                                                        _Pozycja_HA.CenaT = CType(Xml_p_1_t.InnerText.Trim.Replace(".", ","), Double)
                                                                    Case Else
                                                                End Select
                                                            Next
                                                        Case Else
                                                    End Select
                                                Next


                                                ' Only POZYCJA children become items. Other children
                                                ' of POZYCJE are skipped.
                                                Dokument.DodajPozycje(_Pozycja_HA)
                                                _Czy_Wczytano_pozycje = True
                                            End If
                                        Next
                                    End If
                                Next

                                ' Each DOKUMENT is added after all its children are read.
                                ' Documents added before a later exception stay in the collection
                                ' until the caller discards it.
                                GenerujDokumenty_RO._Dokumenty_HA.AddNew(Dokument)
                            End If
                        Next
                    End If
                Next


                ' IIf evaluates both arguments and returns Object, which is converted back to
                ' Boolean here. In test mode, a file without any POZYCJA gives False.
                Return IIf(Czy_Test, _Czy_Wczytano_pozycje, True)
#End Region
            Catch ex As Exception
                ' Bad dates and numbers thrown by CType end up here. In test mode the message box
                ' is suppressed.
                If Czy_Test = False Then
                    JK_Komunikat(_Tlo._White,
                                 _Ikona._PZM_Error_32x32,
                                 "Błąd dekodowania danych pliku XML",
                                 "" & ex.Message & "",
                                 "",
                                 _Button_Ikona._Zamknij_16x16,
                                 "",
                                 _Button_Ikona._Brak,
                                 True,
                                 -1,
                                 DialogResult.OK,
                                 -1,
                                 "",
                                 _Button_Ikona._Brak,
                                 Nothing)
                End If
                ' Only the local reference is cleared. The shared collection is left for the
                ' caller to handle.
                Dokument = Nothing
                Return False
            End Try
#End Region
        Catch ex As Exception
            ' Reached when LoadXml rejects text that is not well-formed.
            If Czy_Test = False Then
                JK_Komunikat(_Tlo._White,
                             _Ikona._PZM_Error_32x32,
                             "Błąd struktury XML",
                             "Błąd struktury XML " & ex.Message,
                             "",
                             _Button_Ikona._Zamknij_16x16,
                             "",
                             _Button_Ikona._Brak,
                             True,
                             -1,
                             DialogResult.OK,
                             -1,
                             "",
                             _Button_Ikona._Brak,
                             Nothing)
            End If
            Dokument = Nothing
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Adds a string attribute with an upper-cased code and, on request, appends "code:value" plus
    ''' a line break to the document's description. For example, ("nr", "5", True) appends "nr:5"
    ''' and stores code "NR".
    ''' </summary>
    Private Sub Dodaj_Atr_Dok(ByRef _Dokument_HA As Dokument_HA_Class, ByVal _Atr_Kod As String, ByVal _Atr_Wart As String, Optional ATR_do_Opisu As Boolean = False)
        If ATR_do_Opisu = True Then
            _Dokument_HA.Opis &= _Atr_Kod & ":" & _Atr_Wart & vbNewLine
        End If

        _Dokument_HA.Atrybuty_AddNew(New Atrybuty_Class.Atrybut With {.Typ = Atrybuty_Class.Atrybut_Typ._String, .Kod = _Atr_Kod.ToUpper, .Wartosc = _Atr_Wart})
    End Sub

    ''' <summary>
    ''' Item counterpart of Dodaj_Atr_Dok. The description keeps the code's original case while the
    ''' stored attribute code is upper-cased.
    ''' </summary>
    Private Sub Dodaj_Atr_Poz(ByRef _Pozycja_HA As Dokument_HA_Class.Pozycja_HA, ByVal _Atr_Kod As String, ByVal _Atr_Wart As String, Optional ATR_do_Opisu As Boolean = False)
        If ATR_do_Opisu = True Then
            _Pozycja_HA.Opis &= _Atr_Kod & ":" & _Atr_Wart & vbNewLine
        End If

        _Pozycja_HA.Atrybuty.DodajAtrybut(New Atrybuty_Class.Atrybut With {.Typ = Atrybuty_Class.Atrybut_Typ._String, .Kod = _Atr_Kod.ToUpper, .Wartosc = _Atr_Wart})
    End Sub

#End Region

    ''' <summary>
    ''' A minimised window drops off the taskbar, leaving the tray icon as the way back.
    ''' </summary>
    Private Sub Form1_SizeChanged(sender As Object, e As System.EventArgs) Handles Me.SizeChanged
        If Me.WindowState = FormWindowState.Minimized Then
            Me.ShowInTaskbar = False
        Else
            Me.ShowInTaskbar = True
        End If
    End Sub

    ''' <summary>
    ''' Restores the window from the tray and shows its taskbar button again.
    ''' </summary>
    Private Sub NotifyIcon1_MouseDoubleClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles NotifyIcon1.MouseDoubleClick
        Me.Activate()
        Me.WindowState = FormWindowState.Normal
        Me.ShowInTaskbar = True
    End Sub

    ''' <summary>
    ''' Makes the same source choice as Form1_Load but reads the setting at call time, so it follows
    ''' the current value.
    ''' </summary>
    Private Sub Button_Eksportuj_Click(sender As System.Object,
                                       e As System.EventArgs)

        If Rejestr_Odczytaj("Importuj pliki z", False).ToString.Trim.ToUpper = "z FTP".ToUpper Then
            Importuj_z_FTP()
        Else
            Importuj_z_Folderu()
        End If

    End Sub

    ''' <summary>
    ''' Pauses the timer and lists the FTP directory. For each .xml name it downloads the file into
    ''' the local folder, parses it and runs generation. After a successful generation the file is
    ''' renamed on the server into the imported folder. Then, unless turned off, it lists that
    ''' folder and deletes .xml files older than the chosen number of days. Any exception ends the
    ''' whole run, skipping remaining files and the clean-up, but the timer is restarted after the
    ''' Try either way.
    ''' </summary>
    Private Sub Importuj_z_FTP()

        JK_Automat1.Timer_Stop("automat wstrzymany")
        Application.DoEvents()


        Try

            ' The local folder, the FTP address and the imported folder are later joined with file
            ' names by plain concatenation after passing through JK_LastChar with the matching
            ' separator.
            Dim Katalog_plikow_na_dysku As String = JK_LastChar(Rejestr_Odczytaj("Katalog plików na dysku", False).ToString.Trim, "\")
            Dim Folder_plikow_zimportowanych As String = JK_LastChar(Rejestr_Odczytaj("Nazwa folderu dla zaimportowanych plików", False).ToString.Trim, "/")

            Dim FTP_address As String = JK_LastChar(Rejestr_Odczytaj("Adres FTP", False).ToString.Trim, "/")
            Dim FTP_user_name As String = Rejestr_Odczytaj("Użytkownik FTP", False).ToString.Trim
            Dim FTP_password As String = Rejestr_Odczytaj("Hasło FTP", False).ToString.Trim
            Dim FTP_use_active As Boolean = (Rejestr_Odczytaj("FTP active <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
            Dim FTP_Timeout As String = Rejestr_Odczytaj("FTP Timeout (ms)", False).ToString.Trim

            Dim File_List_To_Load As New List(Of String)

            ' NLST returns bare names, one per line. Every name containing ".XML" anywhere, in any
            ' case, is kept, and duplicates are dropped.
            Dim FTPrequest As FtpWebRequest = WebRequest.Create(New System.Uri(FTP_address))
            FTPrequest.UsePassive = Not FTP_use_active
            ' The setting string is converted implicitly to the Integer Timeout. For example,
            ' "120000" gives two minutes.
            FTPrequest.Timeout = FTP_Timeout
            FTPrequest.Method = "NLST"
            FTPrequest.Credentials = New NetworkCredential(FTP_user_name, FTP_password)

            Dim myResponse As FtpWebResponse = FTPrequest.GetResponse()
            Dim responseStream As Stream = myResponse.GetResponseStream()
            Dim data As String = ""

            Using sr As New StreamReader(responseStream)
                Do While sr.Peek <> -1
                    data = sr.ReadLine
                    If InStr(data.ToUpper, ".XML") > 0 Then
                        If Not File_List_To_Load.Contains(data) Then
                            File_List_To_Load.Add(data)
                        End If
                    End If
                Loop
            End Using

            For Each File_name As String In File_List_To_Load
                ' A listed name that would resolve outside the local folder, such as one starting
                ' with "..\", is skipped before any download.
                If Not Plik_w_katalogu(Katalog_plikow_na_dysku, File_name) Then Continue For

                ' Pobieranie plików
                Dim myWebClient As New WebClient
                Dim Plik_Odczytany_bytes As Byte()
                Dim Tekst As String

                ' The download uses the same credentials as the listing, at the address joined
                ' with the listed name.
                myWebClient.Credentials = New NetworkCredential(FTP_user_name, FTP_password)
                Plik_Odczytany_bytes = myWebClient.DownloadData(JK_LastChar(FTP_address, "/") & File_name)

                ' The download is decoded as UTF-8. It is saved as UTF-8 with a byte-order mark,
                ' which the reader honours, overwriting any local file with the same name.
                Tekst = Encoding.UTF8.GetString(Plik_Odczytany_bytes, 0, Plik_Odczytany_bytes.Length)

                ' An empty or whitespace-only download is neither saved nor parsed, and it stays
                ' on the server for the next run.
                If Not Tekst.Trim = "" Then
                    Dim objUTF8 As New UTF8Encoding(True)
                    Dim sw As New StreamWriter(Katalog_plikow_na_dysku & File_name, False, objUTF8)

                    Tekst = JK_Konwertuj_Tekst_WIN_UTF8(Tekst)
                    sw.Write(Tekst)
                    sw.Flush()
                    sw.Close()

                    ' The saved local copy is what gets parsed, so the local folder keeps every
                    ' downloaded file, including files that fail to parse.
                    If Wczytaj_plik_XML_MilaFen_dekoduj_dane(Katalog_plikow_na_dysku & File_name) = True Then
                        ' Generuj dokumenty
                        GroupBox3.Enabled = False
                        JK_OPT_Sesja = Nothing

                        JK_Powiedz(True)
                        ' The server-side rename happens only when generation returns True. A
                        ' failed file stays in the listed directory and is tried again on the next
                        ' tick.
                        If GenerujDokumenty_RO.Generuj_Dokumenty_RO1(Me) = True Then
                            Dim requestDir As Uri = New Uri(FTP_address & File_name)

                            Dim FTP_rename_file_request As FtpWebRequest = WebRequest.Create(requestDir)
                            FTP_rename_file_request.Method = "RENAME"
                            FTP_rename_file_request.Credentials = New NetworkCredential(FTP_user_name, FTP_password)
                            ' The target is relative to the file's directory. With file "a.xml"
                            ' and folder value "Wczytane/", it becomes "./Wczytane/a.xml".
                            FTP_rename_file_request.RenameTo = "./" & Folder_plikow_zimportowanych & File_name
                            Dim response As FtpWebResponse = FTP_rename_file_request.GetResponse()
                            response.Close()
                            oo()
                        Else
                            oo()
                        End If
                        ' Reset after every parsed file, whatever the generation result, so the
                        ' form is usable between files.
                        JK_Powiedz(False)
                        GroupBox3.Enabled = True
                        Button_Zapisz.Enabled = False
                    End If
                End If
            Next

            ' Any value other than "Nie kasuj" must convert to a number of days at the comparison
            ' below. For example, "3" deletes entries dated before now minus three days.
            Dim Import_usun_starsze As String = Rejestr_Odczytaj("Kasuj zaimportowane pliki starsze niż ilość dni:", False).ToString.Trim
            If Not Import_usun_starsze.Trim.ToUpper = "Nie kasuj".ToUpper Then

                Dim File_List_To_Delete As New List(Of String)

                Dim FTPrequestDir As FtpWebRequest = WebRequest.Create(New System.Uri(JK_LastChar(FTP_address, "/") & JK_LastChar(Folder_plikow_zimportowanych, "/")))
                FTPrequestDir.UsePassive = Not FTP_use_active
                FTPrequestDir.Timeout = FTP_Timeout
                ' LIST rather than NLST, because the clean-up needs each file's date, and only the
                ' detailed listing carries it.
                FTPrequestDir.Method = "LIST"
                FTPrequestDir.Credentials = New NetworkCredential(FTP_user_name, FTP_password)

                Dim myResponseDir As FtpWebResponse = FTPrequestDir.GetResponse()
                Dim responseStreamDir As Stream = myResponseDir.GetResponseStream()
                Dim dataDir As String = ""

                Using sr As New StreamReader(responseStreamDir)
                    Do While sr.Peek <> -1
                        dataDir = sr.ReadLine
                        If InStr(dataDir.ToUpper, ".XML") > 0 Then
                            If Not File_List_To_Delete.Contains(dataDir) Then
                                File_List_To_Delete.Add(dataDir)
                            End If
                        End If
                    Loop
                End Using
                ' Expects a Unix-style listing line: ten permission characters, fields up to the
                ' size, then month name (group 1), day with leading space(s) (group 2), a
                ' five-character time or year after a space (group 3) and the name (group 4). For
                ' example, "-rw-r--r-- 1 u g 1234 Mar  5 14:30 a.xml" gives "Mar", "  5", "
                ' 14:30", "a.xml".
                Dim rr As New Regex(".{10}\s*\d\s.+\s.+\s+\d+\s([a-zA-Z]{3})(\s\d\d|\s\s\d)(\s.{5})\s*(.+)")

                For Each FileI As String In File_List_To_Delete
                    ' A line that does not match leaves the groups empty. ParseExact then throws,
                    ' and the Catch ends the clean-up.
                    Dim m1 As Match = rr.Match(FileI)
                    Dim dt As Date
                    ' When a time is shown the year is left out, so ParseExact uses the current
                    ' year, or the year before for a date that would lie ahead. The time of day is
                    ' dropped and the date is taken at midnight. The month names are English.
                    If m1.Groups(3).Value.Contains(":") Then
                        dt = Date.ParseExact(m1.Groups(2).Value.Trim & " " & m1.Groups(1).Value.Trim, "d MMM", Globalization.CultureInfo.InvariantCulture)
                        If dt > Now.AddDays(1) Then dt = dt.AddYears(-1)
                    Else
                        ' Entries that show a year instead of a time are parsed with the full "d
                        ' MMM yyyy" pattern.
                        dt = Date.ParseExact(m1.Groups(2).Value.Trim & " " & m1.Groups(1).Value.Trim & " " & m1.Groups(3).Value.Trim, "d MMM yyyy", Globalization.CultureInfo.InvariantCulture)
                    End If

                    ' The day count goes through CType to Double. With "10", every entry dated
                    ' more than ten days before now is deleted.
                    If dt < Now.AddDays(-1 * CType(Import_usun_starsze.Trim, Double)) Then
                        ' The name from group 4 is appended to the imported folder's URL.
                        Dim requestDir As Uri = New Uri(JK_LastChar(FTP_address, "/") & JK_LastChar(Folder_plikow_zimportowanych, "/") & m1.Groups(4).Value.Trim)

                        Dim FTP_delete_file_request As FtpWebRequest = WebRequest.Create(requestDir)
                        FTP_delete_file_request.Method = "DELE"
                        FTP_delete_file_request.Credentials = New NetworkCredential(FTP_user_name, FTP_password)
                        Dim response As FtpWebResponse = FTP_delete_file_request.GetResponse()
                        response.Close()
                        oo()
                    End If
                Next
            End If


        Catch ex As Exception
            ' Restores the UI in case the exception came during generation, while the busy
            ' indicator was on and the group box was disabled.
            JK_Powiedz(False)
            GroupBox3.Enabled = True
            oo()
        End Try

        ' Reached after both a normal finish and an exception.
        JK_Automat1.Timer_Start()
    End Sub

    ''' <summary>
    ''' Resolves the folder and the folder plus name to full paths and returns True only when the
    ''' combined path lies inside the folder and is longer than it. For example, folder "C:\In\"
    ''' with "a.xml" gives True, while "..\b.xml" resolves to "C:\b.xml" and gives False. An empty
    ''' folder stands for the working directory, and any path error gives False.
    ''' </summary>
    Private Function Plik_w_katalogu(ByVal Katalog As String, ByVal Nazwa As String) As Boolean
        Try
            Dim Baza As String = Path.GetFullPath(If(Katalog = "", ".", Katalog))
            ' The trailing separator keeps "C:\In" from matching a sibling such as "C:\Inbox\x".
            If Not Baza.EndsWith(Path.DirectorySeparatorChar.ToString) Then Baza &= Path.DirectorySeparatorChar
            Dim Pelna As String = Path.GetFullPath(Katalog & Nazwa)
            ' The length check rejects a name that resolves to the folder itself.
            Return Pelna.StartsWith(Baza, StringComparison.OrdinalIgnoreCase) AndAlso Pelna.Length > Baza.Length
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Folder version of the import. It pauses the timer, takes the .xml files in the configured
    ''' folder, and parses and generates each one. Files whose generation succeeds are moved into
    ''' the imported subfolder, while files that fail stay put and are tried again on the next tick.
    ''' No clean-up of old files happens on this path.
    ''' </summary>
    Private Sub Importuj_z_Folderu()


        JK_Automat1.Timer_Stop("automat wstrzymany")
        Application.DoEvents()


        Try

            Dim Katalog_plikow_na_dysku As String = JK_LastChar(Rejestr_Odczytaj("Folder plików na dysku", False).ToString.Trim, "\")
            Dim Folder_plikow_zimportowanych As String = JK_LastChar(Rejestr_Odczytaj("Folder (nazwa) dla zaimportowanych plików", False).ToString.Trim, "\")

            Dim File_List_To_Load As New List(Of String)

            ' GetFiles returns full paths. A three-letter extension pattern also matches longer
            ' extensions such as ".xmlx", and the ".XML" check below keeps those too.
            Dim FileName() As String = Directory.GetFiles(Katalog_plikow_na_dysku, "*.xml")

            For Each data As String In FileName
                If InStr(data.ToUpper, ".XML") > 0 Then
                    If Not File_List_To_Load.Contains(data) Then
                        File_List_To_Load.Add(data)
                    End If
                End If
            Next

            For Each File_name As String In File_List_To_Load
                If Wczytaj_plik_XML_MilaFen_dekoduj_dane(File_name) = True Then
                    ' Generuj dokumenty
                    GroupBox3.Enabled = False
                    JK_OPT_Sesja = Nothing

                    JK_Powiedz(True)
                    If GenerujDokumenty_RO.Generuj_Dokumenty_RO1(Me) = True Then
                        ' The target is the source folder, then the imported folder, then the name
                        ' after the last "\". For example, "C:\In\a.xml" goes to
                        ' "C:\In\Wczytane\a.xml" when the folder value is "Wczytane\". File.Move
                        ' throws if that file already exists or the subfolder is missing, which
                        ' ends the run through the Catch.
                        System.IO.File.Move(File_name, Katalog_plikow_na_dysku & Folder_plikow_zimportowanych & Mid(File_name, InStrRev(File_name, "\") + 1))
                        oo()
                    Else
                        oo()
                    End If

                    JK_Powiedz(False)
                    GroupBox3.Enabled = True
                    Button_Zapisz.Enabled = False
                End If
            Next

        Catch ex As Exception
            ' Same UI restore as in the FTP import.
            JK_Powiedz(False)
            GroupBox3.Enabled = True
            oo()
        End Try

        ' Reached after both a normal finish and an exception.
        JK_Automat1.Timer_Start()
    End Sub

    Private Sub JK_Automat1_Load(sender As System.Object, e As System.EventArgs) Handles JK_Automat1.Load

    End Sub


End Class
