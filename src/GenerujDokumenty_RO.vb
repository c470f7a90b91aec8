' Registers the import settings and then turns the in-memory source documents into RO documents in
' Optima, document type 308. Generuj_Dokumenty_RO1 logs in and reads back the registered settings
' by the same labels. It walks _Dokumenty_HA.Dokumenty_HA and opens a new session and document
' each time the source NumerPelny changes. Within that document it fills the header, payer,
' recipient, currency, payment and attributes, then adds items for every entry. The module-level
' Faktura, Kontrahenci and JK_OPT_Sesja carry the open document between loop iterations until it
' is saved at the next number change or after the loop.
Imports JK_Bibliotekax_4
Imports JK_Bibliotekax_4.JK_Struktury


Module GenerujDokumenty_RO



    ''' <summary>
    ''' Faktura stays the open document across loop iterations, so consecutive entries with the same
    ''' NumerPelny append items to it.
    ''' </summary>
    Public Faktury As CDNHlmn.DokumentyHaMag
    Public Faktura As CDNHlmn.IDokumentHaMag
    ''' <summary>
    ''' Rebuilt from each new session so that lookups run against that session.
    ''' </summary>
    Public Kontrahenci As CDNBase.ICollection
    Public KontrahentPlatnik As CDNHeal.IKontrahent
    Public KontrahentOdbiorca As CDNHeal.IKontrahent
    Public Towary As CDNTwrb1.Towary
    Public Towar As CDNTwrb1.Towar
    ''' <summary>
    ''' The source collection that Generuj_Dokumenty_RO1 iterates and passes to the duplicate check.
    ''' </summary>
    Public _Dokumenty_HA As New Dokumenty_HA_Class


    ''' <summary>
    ''' Each AddNew takes a label, a default, a group and, for yes/no settings, the allowed values.
    ''' Generuj_Dokumenty_RO1 reads the values back from the registry using these exact labels as
    ''' keys, so a label changed here must also change there.
    ''' </summary>
    Public Sub MyApp_Par_Dodatkowe_dodaj_parametry_KNF_Generuj_Dokumenty_RO()

        'Parametry 'Dodane Dodatkowe' zapisywane przy zapisie do rejestru
        'Parametry 'Dodane Dodatkowe' odczytywane podczas odczytu z rejestru
        '1)
        MyApp_Par_Dodatkowe.AddNew("Dopisuj atrybuty dokumentu również do Opisu dokumentu <Tak/Nie>", "Tak", _
                          "Wspólne", {"Tak", "Nie"})
        '2)
        MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", "Tak", _
                          "Wspólne", {"Tak", "Nie"})

        '3)
        MyApp_Par_Dodatkowe.AddNew("Zakładaj wiele atrybutów pozycji jeżeli wartość jest dłuższa niż 100 znaków <Tak/Nie>", "Tak", _
                                   "Wspólne", {"Tak", "Nie"})


        '3)
        MyApp_Par_Dodatkowe.AddNew("Czy kontrolować istnienie zamówienia (sprawdzenie: Nr.zamówienia) <Tak/Nie>", "Tak", _
                                   "Wspólne", {"Tak", "Nie"})


        '4)
        MyApp_Par_Dodatkowe.AddNew("Czy zapisywać dokumenty do Bufora <Tak/Nie>", "Tak", _
                                   "Wspólne", {"Tak", "Nie"})

        '5)
        MyApp_Par_Dodatkowe.AddNew("Kod kontrahenta jednorazowego", "!NIEOKREŚLONY!", "Nagłówek dokumentu")

        '6)
        MyApp_Par_Dodatkowe.AddNew("Na ile dni ustawić ważność rezerwacji zamówienia", "10", _
                                   "Nagłówek dokumentu")

        '7)
        MyApp_Par_Dodatkowe.AddNew("Symbol dokumentu RO", "RO", "Nagłówek dokumentu")

        '8)
        MyApp_Par_Dodatkowe.AddNew("Domyślna forma płatności", "przelew", "Nagłówek dokumentu")

        '9)
        MyApp_Par_Dodatkowe.AddNew("Kod atrybutu z nazwą aplikacji importującej", "Aplikacja", "Nagłówek dokumentu (atrybut)")


        '10)
        MyApp_Par_Dodatkowe.AddNew("Czy napisywać dane Płatnika z Optimy informacją z pliku <Tak/Nie>", "Nie", _
                                   "Dane płatnika", {"Tak", "Nie"})


        '11)
        MyApp_Par_Dodatkowe.AddNew("Czy napisywać dane Odbiorcy z Optimy informacją z pliku <Tak/Nie>", "Nie", _
                                   "Dane odbiorcy", {"Tak", "Nie"})

    End Sub




    ''' <summary>
    ''' Saves everything pending in the global session. A failure is reported to the status list and
    ''' the status bar instead of being rethrown, so the caller carries on.
    ''' </summary>
    Private Sub Zapis_Sesji()


        Try

            JK_OPT_Sesja.Save()

        Catch ex As Exception
            Call _Bledy_Obsluga_Komunikatow_Catch("#CBłąd! (Zapis_Sesji)", ex)

            Form1.TSL_Status.Text = "Błąd! (Zapis_Sesji)"
            Form1.TSL_Status_Ustaw_Ikone(My.Resources.Resources.Uwaga_24x24, True)

        End Try
    End Sub

    ''' <summary>
    ''' Returns True when login succeeds and the loop runs to the end. Forma_Wolajaca is only used
    ''' to show status icons and text.
    ''' </summary>
    Public Function Generuj_Dokumenty_RO1(Optional ByVal Forma_Wolajaca As _
    Form_Pusta = Nothing) As Boolean

        ' Clears the status entries left by any previous run before new ones are added.
        Form_Status_Kasuj_Poprzedne_Statusy()


        Dim _Czy_Cos_Zrobiono As Boolean = False


        ' Demo mode leaves before login. Exit Function returns the default False, and no logout is
        ' attempted.
        If _Czy_Wersja_Demo = True Then
            Call Form_Status_Dodaj_Opis("#CWersja DEMO NIE zapisuje dokumentów do Optimy!")
            _Czy_Cos_Zrobiono = False
            Exit Function
        End If

        Try

            ' Logs in to the KB and HA modules. If login fails, the red-flag status is shown and
            ' control falls through to the logout attempt, returning False.
            If JK_CDN_Logowanie_OPT("KB;HA", Nothing, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, False) Then

                Dim Nr_Pelny_HA_Poprzedni As String = ""
                Dim _Czy_Dodano_wszystkie_pozycje As Boolean = True

                Dim _Czy_Zapisywac_dokument_do_Bufora As Boolean = False


                Dim _Kod_kontrahenta_jednorazowego As String = ""

                Dim _Ważnosc_rezerwacji_TrN_w_dniach As Integer = 0

                Dim _Forma_platnosci_Domyslna As String = ""

                Dim _Czy_kontrolowac_obecnosc_zamowienia_RO_wzgledem_CRM As Boolean = False

                Dim _Symbol_Dokumentu_Importu_RO As String = ""

                Dim _Kod_atrybutu_z_nazwa_aplikacji_importujacej As String = ""

                Dim _Czy_nadpisywac_dane_z_Optimy_Platnik As Boolean = False
                Dim _Czy_nadpisywac_dane_z_Optimy_Odbiorca As Boolean = False

                ' Each yes/no setting is true only when its trimmed, upper-cased value equals TAK,
                ' so an empty or unexpected value counts as Nie.
                _Czy_Zapisywac_dokument_do_Bufora = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy zapisywać dokumenty do Bufora <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")

                _Kod_kontrahenta_jednorazowego = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Kod kontrahenta jednorazowego", False).ToString.Trim
                Dim Dopisuj_atrybuty_dokumentu_wiele_jezeli_wartosc_dlugosc_1024_HA As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Zakładaj wiele atrybutów dokumentu jeżeli wartość jest dłuższa niż 1024 znaków <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
                Dim Dopisuj_atrybuty_pozycji_wiele_jezeli_wartosc_dlugosc_100_TwMem As Boolean = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Zakładaj wiele atrybutów pozycji jeżeli wartość jest dłuższa niż 100 znaków <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")

                _Ważnosc_rezerwacji_TrN_w_dniach = CInt(JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Na ile dni ustawić ważność rezerwacji zamówienia", False).ToString.Trim)

                _Forma_platnosci_Domyslna = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Domyślna forma płatności", False).ToString.Trim

                _Czy_kontrolowac_obecnosc_zamowienia_RO_wzgledem_CRM = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy kontrolować istnienie zamówienia (sprawdzenie: Nr.zamówienia) <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
                _Symbol_Dokumentu_Importu_RO = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Symbol dokumentu RO", False).ToString.Trim.ToUpper

                _Kod_atrybutu_z_nazwa_aplikacji_importujacej = JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Kod atrybutu z nazwą aplikacji importującej", False).ToString.Trim

                _Czy_nadpisywac_dane_z_Optimy_Platnik = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy napisywać dane Płatnika z Optimy informacją z pliku <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")
                _Czy_nadpisywac_dane_z_Optimy_Odbiorca = (JK_Bibliotekax_4.JK_Rejestry.Rejestr_Odczytaj("Czy napisywać dane Odbiorcy z Optimy informacją z pliku <Tak/Nie>", False).ToString.Trim.ToUpper = "TAK")


                ' This session only loads Kontrahenci. It is then set to Nothing, so the save
                ' check on the first loop iteration finds no session and saves nothing.
                JK_OPT_Sesja = JK_OPT_Login.CreateSession()
                Kontrahenci = CType(JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing), CDNBase.ICollection)
                JK_OPT_Sesja = Nothing


                ' Runs once over the whole source collection before any document is built.
                If _Czy_kontrolowac_obecnosc_zamowienia_RO_wzgledem_CRM = True Then Call Kontrola_Duplikacji_RO_TrN_NumerObcy(_Dokumenty_HA, _Symbol_Dokumentu_Importu_RO, _Kod_atrybutu_z_nazwa_aplikacji_importujacej, Form1)

                Dim L_HA_Cnt As Integer = _Dokumenty_HA.Dokumenty_HA.Count
                Dim Ktory As Integer = 0

                ' Entries are grouped only when they are adjacent. Numbers A, A, B give two
                ' documents, with A holding items from both of its entries. Numbers A, B, A give
                ' three documents.
                For Each _Dokument_HA As Dokument_HA_Class In _Dokumenty_HA.Dokumenty_HA

                    Ktory += 1

                    ' A new number closes the current document and starts the next one. An entry
                    ' with the same number skips the whole header block and only adds its items.
                    If Nr_Pelny_HA_Poprzedni <> _Dokument_HA.NumerPelny Then
                        ' The previous document is saved only if every item batch added to it
                        ' succeeded. Otherwise its session is replaced below without saving.
                        If (Not IsNothing(JK_OPT_Sesja)) And _Czy_Dodano_wszystkie_pozycje = True Then
                            Call Form_Status_Dodaj_Opis("Zapisuję dokument do bazy...")
                            Call Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.Zapisz_do_Optimy_24x24, "Zapisuję dokument do bazy...")
                            Application.DoEvents()

                            Faktura.Bufor = CInt(IIf(_Czy_Zapisywac_dokument_do_Bufora = True, 1, 0))
                            Call Zapis_Sesji()
                            Call Form_Status_Dodaj_Opis("#NZapisano dokument: " & Faktura.NumerPelny)
                            Call Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.ZAPISZ_OK, "Zapisano dokument: " & Faktura.NumerPelny)
                            Application.DoEvents()

                        End If

                        ' Resets the flag for the document about to be started, after the save
                        ' decision for the previous one.
                        _Czy_Dodano_wszystkie_pozycje = True

                        Call JK_Redukuj_Pamiec()

                        Nr_Pelny_HA_Poprzedni = _Dokument_HA.NumerPelny
                        ' Each document gets its own session, counterparty collection and document
                        ' collection, so the next Zapis_Sesji call covers only this document.
                        JK_OPT_Sesja = JK_OPT_Login.CreateSession()

                        Kontrahenci = CType(JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing), CDNBase.ICollection)
                        Faktury = CType(JK_OPT_Sesja.CreateObject("CDN.DokumentyHaMag", Nothing), CDNHlmn.DokumentyHaMag)

                        Faktura = CType(Faktury.AddNew, CDNHlmn.IDokumentHaMag)

                        Call Form_Status_Dodaj_Opis("(" & Ktory & " z " & L_HA_Cnt & ") " & "Zakładam dokument do zamówienia: " & _Dokument_HA.NumerPelny & "...")
                        Call Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.STOPY_16x16, "(" & Ktory & " z " & L_HA_Cnt & ") " & "Zakładam dokument do zamówienia: " & vbCrLf & _Dokument_HA.NumerPelny)

                        Faktura.Rodzaj = 308000 'RO
                        Faktura.TypDokumentu = 308 'RO
                        ' Nr_Pelny_HA_Poprzedni has just been set to the current number, so the
                        ' source order number is stored as the document's foreign number.
                        Faktura.NumerObcy = Nr_Pelny_HA_Poprzedni

                        Dim Definicja_dokumentu_RO As Object
                        ' Every filter string in this method doubles single quotes, so an
                        ' apostrophe in file or setting values stays inside the quoted literal.
                        Definicja_dokumentu_RO = JK_OPT_Sesja.CreateObject("CDN.DefinicjeDokumentow").Item("DDf_Nieaktywna = 0 and DDf_Symbol='" & Replace(_Symbol_Dokumentu_Importu_RO, "'", "''") & "'")
                        Dim Nr_temp As OP_KASBOLib.Numerator = Faktura.Numerator
                        Nr_temp.DefinicjaDokumentu = CType(Definicja_dokumentu_RO, CDNHeal.DefinicjaDokumentu)

                        Faktura.DataSprzedazy = _Dokument_HA.Data_Operacji
                        Faktura.DataWys = _Dokument_HA.Data_Wystawienia
                        Faktura.Termin = _Dokument_HA.Data_Wystawienia.AddDays(_Ważnosc_rezerwacji_TrN_w_dniach)


                        ' String.Concat with "" turns a Nothing NIP into "". The payer is looked
                        ' up by NIP first. If that fails, the same NIP is tried as a counterparty
                        ' code. If both fail, a counterparty is created from the file data. An
                        ' empty NIP selects the one-time counterparty instead.
                        If String.Concat(_Dokument_HA.Platnik.Nip, "") <> "" Then


                            Try

                                KontrahentPlatnik = CType(Kontrahenci("Knt_Nip = '" & Replace(_Dokument_HA.Platnik.Nip, "'", "''") & "'"), CDNHeal.IKontrahent)
                                Faktura.Podmiot = KontrahentPlatnik

                            Catch ex As Exception
                                Call Form_Status_Dodaj_Opis_Debug("#CBłąd! " & ex.Message)
                                Try
                                    KontrahentPlatnik = CType(Kontrahenci("Knt_Kod = '" & Replace(_Dokument_HA.Platnik.Nip, "'", "''") & "'"), CDNHeal.IKontrahent)
                                    Faktura.Podmiot = KontrahentPlatnik

                                Catch exx As Exception
                                    Call Form_Status_Dodaj_Opis_Debug("#CBłąd! " & exx.Message)

                                    Call Form_Status_Dodaj_Opis("#P     dodaję kontrahenta: " & _Dokument_HA.Platnik.Nip & " " & _Dokument_HA.Platnik.Nazwa1)
                                    Call Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.Dodaj_Knt_24x24, "dodaję kontrahenta: " & _Dokument_HA.Platnik.Nip & vbCrLf & _Dokument_HA.Platnik.Nazwa1)

                                    Dim Kontrahent_temp As CDNHeal.Kontrahent = CType(JK_OPT_Dodaj_KNT(JK_OPT_Login, JK_OPT_Sesja, _Dokument_HA.Platnik), CDNHeal.Kontrahent)
                                    ' Export and the RozliczamPodatekWOSS flag are copied here
                                    ' only when the counterparty was just created. Found
                                    ' counterparties leave them as the document sets them.
                                    Faktura.Export = Kontrahent_temp.Export
                                    If Kontrahent_temp.Export = 10 Then Faktura.RozliczamPodatekWOSS = 1

                                    ' The collection is reloaded from the session so that the
                                    ' counterparty just added can be found by its Akronim.
                                    Kontrahenci = CType(JK_OPT_Sesja.CreateObject("CDN.Kontrahenci", Nothing), CDNBase.ICollection)
                                    KontrahentPlatnik = CType(Kontrahenci(" Knt_Kod = '" & Replace(Kontrahent_temp.Akronim, "'", "''") & "' "), CDNHeal.IKontrahent)
                                    Faktura.Podmiot = KontrahentPlatnik

                                End Try

                            End Try

                        Else
                            KontrahentPlatnik = CType(Kontrahenci(" Knt_Kod = '" & Replace(_Kod_kontrahenta_jednorazowego, "'", "''") & "' "), CDNHeal.IKontrahent)
                            Faktura.Podmiot = KontrahentPlatnik
                        End If

                        ' Runs after the Podmiot assignment, which is what lets the file's values
                        ' replace the data taken from Optima.
                        If _Czy_nadpisywac_dane_z_Optimy_Platnik = True Then

                            Faktura.PodNazwa1 = _Dokument_HA.Platnik.Nazwa1
                            Faktura.PodNazwa2 = _Dokument_HA.Platnik.Nazwa2
                            Faktura.PodNazwa3 = _Dokument_HA.Platnik.Nazwa3
                            Faktura.PodAdres.Kraj = String.Concat(_Dokument_HA.Platnik.Adres.Kraj, "")
                            Faktura.PodAdres.Miasto = String.Concat(_Dokument_HA.Platnik.Adres.Miasto, "")
                            Faktura.PodAdres.KodPocztowy = String.Concat(_Dokument_HA.Platnik.Adres.KodPocztowy, "")
                            Faktura.PodAdres.Ulica = String.Concat(_Dokument_HA.Platnik.Adres.Ulica, "")
                            Faktura.PodAdres.Miasto = String.Concat(_Dokument_HA.Platnik.Adres.Miasto, "")

                        End If


                        ' Recipient resolution never creates a counterparty. A NIP that is not
                        ' found falls back to the one-time code. Without a NIP, a first name equal
                        ' to the payer's reuses the payer, and any other name uses the one-time
                        ' code.
                        If String.Concat(_Dokument_HA.Odbiorca.Nip, "") <> "" Then

                            Try

                                KontrahentOdbiorca = CType(Kontrahenci("Knt_Nip = '" & Replace(_Dokument_HA.Odbiorca.Nip, "'", "''") & "'"), CDNHeal.IKontrahent)
                                Faktura.Odbiorca = KontrahentOdbiorca

                            Catch ex As Exception

                                KontrahentOdbiorca = CType(Kontrahenci(" Knt_Kod = '" & Replace(_Kod_kontrahenta_jednorazowego, "'", "''") & "' "), CDNHeal.IKontrahent)
                                Faktura.Odbiorca = KontrahentOdbiorca
                            End Try


                        Else

                            If _Dokument_HA.Platnik.Nazwa1 <> _Dokument_HA.Odbiorca.Nazwa1 Then
                                KontrahentOdbiorca = CType(Kontrahenci(" Knt_Kod = '" & Replace(_Kod_kontrahenta_jednorazowego, "'", "''") & "' "), CDNHeal.IKontrahent)
                            Else
                                KontrahentOdbiorca = KontrahentPlatnik
                            End If

                            Faktura.Odbiorca = KontrahentOdbiorca

                        End If

                        If _Czy_nadpisywac_dane_z_Optimy_Odbiorca = True Then

                            Faktura.OdbNazwa1 = _Dokument_HA.Odbiorca.Nazwa1
                            Faktura.OdbNazwa2 = _Dokument_HA.Odbiorca.Nazwa2
                            Faktura.OdbNazwa3 = _Dokument_HA.Odbiorca.Nazwa3
                            Faktura.OdbAdres.Kraj = String.Concat(_Dokument_HA.Odbiorca.Adres.Kraj, "")

                            Faktura.OdbAdres.Miasto = String.Concat(_Dokument_HA.Odbiorca.Adres.Miasto, "")
                            Faktura.OdbAdres.KodPocztowy = String.Concat(_Dokument_HA.Odbiorca.Adres.KodPocztowy, "")
                            Faktura.OdbAdres.Ulica = String.Concat(_Dokument_HA.Odbiorca.Adres.Ulica, "")
                            Faktura.OdbAdres.Miasto = String.Concat(_Dokument_HA.Odbiorca.Adres.Miasto, "")

                            Faktura.OdbNipE = String.Concat(_Dokument_HA.Odbiorca.Nip, "")

                            ' The country name from the address is mapped to an EU ISO code, and
                            ' OdbNipKraj is only set when the mapping returns something.
                            Dim _Kraj_ODB_ISO_temp = JK_NIP.JK_Oddaj_Kraj_UE_ISO(Faktura.OdbAdres.Kraj)
                            If _Kraj_ODB_ISO_temp.Trim <> "" Then
                                Faktura.OdbNipKraj = _Kraj_ODB_ISO_temp.Trim
                            End If

                        End If

                        ' When Export is 10 and no recipient NIP country was set, the payer's NIP
                        ' country is copied.
                        If Faktura.Export = 10 And Faktura.OdbNipKraj = "" Then

                            Faktura.OdbNipKraj = Faktura.PodNipKraj

                        End If

                        ' Phone and e-mail always come from the file, whatever the
                        ' recipient-overwrite setting says.
                        Faktura.OdbTelefon = String.Concat(_Dokument_HA.Odbiorca.Adres.Telefon, "")
                        Faktura.OdbEmail = String.Concat(_Dokument_HA.Odbiorca.Adres.Email, "")

                        ' The message prints the Podmiot, which is the payer, under the recipient
                        ' label.
                        Call Form_Status_Dodaj_Opis("#S     Wybrany odbiorca: [" & Faktura.Podmiot.Akronim & "] " & Faktura.Podmiot.Nazwa1)

                        ' Currency is set only for a non-empty symbol other than PLN. Otherwise
                        ' the document keeps the currency it was created with.
                        If Not IsNothing(_Dokument_HA.Waluta) Then
                            If _Dokument_HA.Waluta.Trim <> "PLN" And _Dokument_HA.Waluta.Trim <> "" Then
                                Faktura.Waluta = CType(JK_OPT_Sesja.CreateObject("CDN.Waluty").Item("WNa_Nieaktualizowana = 0 and WNa_Symbol='" & Replace(_Dokument_HA.Waluta, "'", "''") & "'"), CDNHeal.Waluta)
                            End If
                        End If

                        ' The file's payment form wins when it is present. Otherwise the
                        ' configured default name is looked up among active payment forms.
                        If Not IsNothing(_Dokument_HA.FormaPlat) AndAlso _Dokument_HA.FormaPlat.Trim <> "" Then
                            Faktura.FormaPlatnosci = CType(JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_NieAktywny = 0 and FPl_Nazwa='" & Replace(_Dokument_HA.FormaPlat, "'", "''") & "'"), OP_KASBOLib.FormaPlatnosci)
                        Else
                            Faktura.FormaPlatnosci = CType(JK_OPT_Sesja.CreateObject("CDN.FormyPlatnosci").Item("FPl_NieAktywny = 0 and FPl_Nazwa='" & Replace(_Forma_platnosci_Domyslna, "'", "''") & "'"), OP_KASBOLib.FormaPlatnosci)
                        End If

                        ' TypNB is fixed to 2 just before the message, so the message always reads
                        ' brutto.
                        Faktura.TypNB = 2 'BRUTTO
                        Call Form_Status_Dodaj_Opis("#S     dokument liczony od : " & IIf(Faktura.TypNB = 2, "brutto", "netto"))

                        Faktura.Uwagi = _Dokument_HA.Opis

                        'ATRYBUTY DOKUMENTU
                        If 1 = 1 Then

                            ' Two passes of attributes. The first adds the importing application's
                            ' name and version under the configured code, with splitting off. The
                            ' second adds the file's attributes, split into several when the
                            ' 1024-character setting is on.
                            Dim Atrybuty_temp_dok As New Atrybuty_Class
                            Atrybuty_temp_dok.DodajAtrybut(New Atrybuty_Class.Atrybut With {.Kod = _Kod_atrybutu_z_nazwa_aplikacji_importujacej, .Wartosc = My.Application.Info.AssemblyName & " [v. " & My.Application.Info.Version.ToString() & "]"})
                            Call JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Faktura, JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Dokument, False, Atrybuty_temp_dok.Atrybuty, Form1)
                            Call JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Faktura, JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Dokument, Dopisuj_atrybuty_dokumentu_wiele_jezeli_wartosc_dlugosc_1024_HA, _Dokument_HA.Atrybuty, Form1)

                        End If

                    End If

                    ' Runs for every entry, whether it opened a new document or continues the
                    ' current one.
                    Call Form_Status_Dodaj_Opis("#SWybrany kraj:" & Faktura.PodNumerNIP.NIPKraj & " : " & Faktura.PodNipKraj & " ; " & Faktura.OdbNumerNIP.NIPKraj & " : " & Faktura.OdbNipKraj)

                    ' Items are appended to the current Faktura. One failed batch from any entry
                    ' with this number blocks saving the whole document.
                    Dim _Czy_Dodano_Pozycje As Boolean = JK_OPT_Dodaj_Pozycje_HA(JK_OPT_Sesja, Faktura, _Dokument_HA.Pozycje.ToArray, Form1, Dopisuj_atrybuty_pozycji_wiele_jezeli_wartosc_dlugosc_100_TwMem)

                    If _Czy_Dodano_Pozycje = False Then _Czy_Dodano_wszystkie_pozycje = False

                Next

                ' The loop only saves when the number changes, so the last document is saved here
                ' under the same all-items rule. An empty collection leaves the session Nothing
                ' and skips this step.
                If Not IsNothing(JK_OPT_Sesja) And _Czy_Dodano_wszystkie_pozycje = True Then
                    Call Form_Status_Dodaj_Opis("Zapisuję dokument do bazy...")
                    Faktura.Bufor = CInt(IIf(_Czy_Zapisywac_dokument_do_Bufora = True, 1, 0))
                    Call Zapis_Sesji()
                    Call Form_Status_Dodaj_Opis("#NZapisano dokument " & Faktura.NumerPelny)
                End If

                Call Form_Status_Dodaj_Opis("Koniec importu.")

                Call Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.META_ZIELONA_32x32, "Koniec importu.")

                ' True only means the loop finished. Documents skipped because of failed items do
                ' not change the result.
                _Czy_Cos_Zrobiono = True
                Return _Czy_Cos_Zrobiono
            Else

                Call Form_Pusta_Module.TSL_Status_Ustaw_IkoneTekst(Forma_Wolajaca, My.Resources.Resources.META_CZERWONA_32x32, "Koniec importu (z błędami).")

            End If

        Catch ex As Exception
            ' An exception ends the whole import, including a failed counterparty, definition or
            ' currency lookup. Documents saved in earlier iterations are not revisited.
            Call _Bledy_Obsluga_Komunikatow_Catch("#CBłąd!", ex)
        End Try


        Try
            ' Logout errors are ignored. This point is reached after a failed login or an
            ' exception, because the successful path returns earlier inside the Try.
            Wylogowanie(Nothing, False)
        Catch ex As Exception

        End Try

        Return _Czy_Cos_Zrobiono

    End Function


End Module
