''' <summary>
''' The connection to Optima and the writing of HA documents (orders) through its API.
''' </summary>
Public Module JK_Module_Optima

    Public JK_OPT_Sesja As CDNBase.AdoSession
    Public JK_OPT_Login As CDNBase.ILogin
    Private JK_OPT_Aplikacja As CDNBase.ApplicationClass

    ''' <summary>
    ''' The connection settings with their defaults.
    ''' </summary>
    Private ReadOnly Parametry_Polaczenia As String(,) = {{"Operator Optimy", "ADMIN"}, {"Hasło operatora Optimy", ""}, {"Firma Optimy", "DEMO"}}

    Public Enum JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu
        Dokument
        Pozycja
    End Enum

    ''' <summary>
    ''' Logs in with the connection settings (Firma Nothing: the setting "Firma Optimy"). A failure
    ''' is reported (in a message too when Czy_Komunikat); with Czy_Okno_Logowania the login window
    ''' then asks again until it is cancelled.
    ''' </summary>
    Public Function JK_CDN_Logowanie_OPT(ByVal Moduly As String, ByVal Forma As Form_Pusta, ByVal Aplikacja As CDNBase.ApplicationClass, ByRef Login As CDNBase.ILogin,
                                         ByVal Czy_Komunikat As Boolean, ByVal Firma As String, ByVal Czy_Okno_Logowania As Boolean) As Boolean
        JK_OPT_Aplikacja = Aplikacja
        Do
            Try
                Aplikacja.LockApp()
                Login = Aplikacja.Login(Rejestr_Odczytaj(Parametry_Polaczenia(0, 0), False).ToString, Rejestr_Odczytaj(Parametry_Polaczenia(1, 0), False).ToString,
                                        If(Firma, Rejestr_Odczytaj(Parametry_Polaczenia(2, 0), False).ToString), Moduly)
                Return True
            Catch ex As Exception
                Aplikacja.UnlockApp()
                _Bledy_Obsluga_Komunikatow_Catch("#CBłąd logowania do Optimy!", ex)
                TSL_Status_Ustaw_IkoneTekst(Forma, Nothing, "Błąd logowania do Optimy!")
                If Czy_Komunikat Then MessageBox.Show(ex.Message, "Błąd logowania do Optimy!")
                If Not Czy_Okno_Logowania OrElse Not Okno_Logowania() Then Return False
            End Try
        Loop
    End Function

    ''' <summary>
    ''' Operator, password and company; OK saves them, Anuluj gives False.
    ''' </summary>
    Private Function Okno_Logowania() As Boolean
        Dim Okno As New Form With {.Name = "Logowanie", .Text = "Logowanie do Optimy", .ClientSize = New Size(320, 140), .FormBorderStyle = FormBorderStyle.FixedDialog,
                                   .StartPosition = FormStartPosition.CenterScreen, .MaximizeBox = False, .MinimizeBox = False}
        Dim Pola As New List(Of TextBox)
        For i As Integer = 0 To 2
            Okno.Controls.Add(New Label With {.Text = Parametry_Polaczenia(i, 0), .Location = New Point(10, 13 + i * 30), .AutoSize = True})
            Pola.Add(New TextBox With {.Name = Parametry_Polaczenia(i, 0), .Text = Rejestr_Odczytaj(Parametry_Polaczenia(i, 0), False).ToString,
                                       .Location = New Point(160, 10 + i * 30), .Width = 150, .UseSystemPasswordChar = (i = 1)})
        Next
        Dim OK As New Button With {.Text = "OK", .DialogResult = DialogResult.OK, .Location = New Point(150, 105)}
        Dim Anuluj As New Button With {.Text = "Anuluj", .DialogResult = DialogResult.Cancel, .Location = New Point(235, 105)}
        Okno.Controls.AddRange(Pola.ToArray)
        Okno.Controls.AddRange({OK, Anuluj})
        Okno.AcceptButton = OK
        Okno.CancelButton = Anuluj

        If Okno.ShowDialog() <> DialogResult.OK Then Return False
        For Each Pole As TextBox In Pola
            Rejestr_Zapisz(Pole.Name, Pole.Text, False)
        Next
        Return True
    End Function

    ''' <summary>
    ''' Drops the session and the login and unlocks the application; Czy_Komunikat says so in
    ''' Forma's status bar.
    ''' </summary>
    Public Sub Wylogowanie(ByVal Forma As Form_Pusta, ByVal Czy_Komunikat As Boolean)
        JK_OPT_Sesja = Nothing
        JK_OPT_Login = Nothing
        If JK_OPT_Aplikacja IsNot Nothing Then JK_OPT_Aplikacja.UnlockApp()
        JK_OPT_Aplikacja = Nothing
        If Czy_Komunikat Then TSL_Status_Ustaw_IkoneTekst(Forma, Nothing, "Wylogowano z Optimy.")
    End Sub

    ''' <summary>
    ''' Registers the connection settings, sets Forma.Tag to whether the login succeeds, then logs
    ''' out.
    ''' </summary>
    Public Sub Ustal_Connection(ByVal Forma As Form_Pusta, ByVal Moduly As String, ByVal Czy_Okno As Boolean)
        For i As Integer = 0 To 2
            MyApp_Par_Dodatkowe.AddNew(Parametry_Polaczenia(i, 0), Parametry_Polaczenia(i, 1), "Połączenie z Optimą")
        Next
        Forma.Tag = JK_CDN_Logowanie_OPT(Moduly, Forma, New CDNBase.ApplicationClass, JK_OPT_Login, False, Nothing, Czy_Okno)
        Wylogowanie(Forma, False)
    End Sub

    ''' <summary>
    ''' Adds the payer to Sesja with Akronim = its NIP. Export is 0 for Poland or no country, 10 for
    ''' another EU country, 1 otherwise.
    ''' </summary>
    Public Function JK_OPT_Dodaj_KNT(ByVal Login As CDNBase.ILogin, ByVal Sesja As CDNBase.AdoSession, ByVal Dane As Kontrahent_HA) As Object
        Dim Knt As CDNHeal.Kontrahent = CType(Sesja.CreateObject("CDN.Kontrahenci"), CDNBase.ICollection).AddNew()
        Dim Kraj As String = String.Concat(Dane.NipKraj, "").ToUpper
        Knt.Akronim = Dane.Nip
        Knt.Nazwa1 = Dane.Nazwa1
        Knt.Nazwa2 = Dane.Nazwa2
        Knt.Nazwa3 = Dane.Nazwa3
        Knt.Nip = Dane.Nip
        Knt.NipKraj = Kraj
        Knt.Adres.Ulica = Dane.Adres.Ulica
        Knt.Adres.KodPocztowy = Dane.Adres.KodPocztowy
        Knt.Adres.Miasto = Dane.Adres.Miasto
        Knt.Adres.Kraj = Dane.Adres.Kraj
        Knt.Export = If(Kraj = "" OrElse Kraj = "PL", 0, If(JK_Oddaj_Kraj_UE_ISO(Kraj) <> "", 10, 1))
        Return Knt
    End Function

    ''' <summary>
    ''' Adds each position with its goods, found by code, else by EAN. A position whose goods are
    ''' not found ends with a red status line and False.
    ''' </summary>
    Public Function JK_OPT_Dodaj_Pozycje_HA(ByVal Sesja As CDNBase.AdoSession, ByVal Faktura As CDNHlmn.IDokumentHaMag, ByVal Pozycje() As Dokument_HA_Class.Pozycja_HA,
                                            ByVal Forma As Form, ByVal Czy_Wiele_Atr As Boolean) As Boolean
        Dim Towary As List(Of CDNTwrb1.Towar) = CType(Sesja.CreateObject("CDN.Towary"), CDNTwrb1.Towary).Cast(Of CDNTwrb1.Towar).ToList
        For Each Pozycja As Dokument_HA_Class.Pozycja_HA In Pozycje
            Dim Towar As CDNTwrb1.Towar = Towary.Find(Function(t) t.Kod = Pozycja.KodTowaru)
            If Towar Is Nothing AndAlso String.Concat(Pozycja.EAN, "") <> "" Then Towar = Towary.Find(Function(t) t.EAN = Pozycja.EAN)
            If Towar Is Nothing Then
                Form_Status_Dodaj_Opis("#CNie znaleziono towaru: " & Pozycja.KodTowaru & " (EAN: " & Pozycja.EAN & ")")
                Return False
            End If

            Dim Element As CDNHlmn.IElementHaMag = Faktura.Elementy.AddNew()
            Element.TowarKod = Towar.Kod
            Element.Ilosc = Pozycja.Ilosc
            Element.JM = Pozycja.JM
            Element.CenaT = Pozycja.CenaT
            Element.Stawka = Pozycja.StawkaVAT
            Element.Flaga = Pozycja.StawkaVAT_FLAGA
            Element.Opis = Pozycja.Opis
            JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(Element, JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Pozycja, Czy_Wiele_Atr, Pozycja.Atrybuty.Atrybuty, Forma)
        Next
        Return True
    End Function

    ''' <summary>
    ''' A value may be 1024 characters long on a document, 100 on a position. A longer one gives
    ''' several attributes of the same code when Czy_Wiele, else it is cut.
    ''' </summary>
    Public Sub JK_OPT_Dodaj_Atrybuty_Do_Obiektu_HA(ByVal Obiekt As Object, ByVal Typ As JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu, ByVal Czy_Wiele As Boolean,
                                                   ByVal Atrybuty As List(Of Atrybuty_Class.Atrybut), ByVal Forma As Form)
        Dim Limit As Integer = If(Typ = JK_OPT_Dodaj_Atrybut_Do_Obiektu_HA_Enum_TypObiektu.Dokument, 1024, 100)
        For Each Atrybut As Atrybuty_Class.Atrybut In Atrybuty
            Dim Wartosc As String = String.Concat(Atrybut.Wartosc, "")
            Do
                Dim Atr As CDNHeal.IAtrybut = CType(Obiekt.Atrybuty, CDNBase.ICollection).AddNew()
                Atr.Kod = Atrybut.Kod
                Atr.Wartosc = Left(Wartosc, Limit)
                Wartosc = Mid(Wartosc, Limit + 1)
            Loop While Czy_Wiele AndAlso Wartosc <> ""
        Next
    End Sub

    ''' <summary>
    ''' In a session of its own, drops from Dokumenty each order for which an RO of that symbol,
    ''' carrying the Kod_Atrybutu attribute, already has NumerObcy = its NumerPelny.
    ''' </summary>
    Public Sub Kontrola_Duplikacji_RO_TrN_NumerObcy(ByVal Dokumenty As Dokumenty_HA_Class, ByVal Symbol As String, ByVal Kod_Atrybutu As String, ByVal Forma As Form)
        Dim Sesja As CDNBase.AdoSession = JK_OPT_Login.CreateSession()
        Dim Zamowienia As New List(Of String)
        For Each Dokument As CDNHlmn.IDokumentHaMag In CType(Sesja.CreateObject("CDN.DokumentyHaMag"), CDNHlmn.DokumentyHaMag)
            If Dokument.NumerPelny.StartsWith(Symbol & "/") AndAlso Dokument.Atrybuty.Cast(Of CDNHeal.IAtrybut).Any(Function(a) a.Kod = Kod_Atrybutu) Then
                Zamowienia.Add(Dokument.NumerObcy)
            End If
        Next
        For Each Dokument As Dokument_HA_Class In Dokumenty.Dokumenty_HA.ToList
            If Zamowienia.Contains(Dokument.NumerPelny) Then
                Form_Status_Dodaj_Opis("#CZamówienie " & Dokument.NumerPelny & " jest już w Optimie (" & Symbol & "), pomijam.")
                Dokumenty.Dokumenty_HA.Remove(Dokument)
            End If
        Next
    End Sub

End Module
