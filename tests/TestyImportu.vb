''' <summary>
''' The timer imports, run by the automat as the program runs them.
''' </summary>
Public Class TestyImportu

    ''' <summary>
    ''' Each test gets fresh settings and a fresh company, with demo mode off because both tests
    ''' expect saved documents.
    ''' </summary>
    Public Sub New()
        Przygotuj()
        _Czy_Wersja_Demo = False
    End Sub

    ''' <summary>
    ''' Two orders besides those of Zamowienie.xml.
    ''' </summary>
    Private Function Inne_Zamowienie() As String
        ' ZAM/17 and ZAM/18 are not in Zamowienie.xml, so this file passes the check for orders
        ' already imported and adds two documents of its own.
        Return File.ReadAllText(Zamowienie).Replace("ZAM/7", "ZAM/17").Replace("ZAM/8", "ZAM/18")
    End Function

    Private Sub Uruchom_Automat(F As Form1)
        ' The automat's single NumericUpDown sets the interval in seconds (in TestyOkien, 2 gives
        ' a 2 s countdown); Timer_Start starts it without the Start button.
        Wszystkie(F.JK_Automat1).OfType(Of NumericUpDown).Single.Value = 1
        F.JK_Automat1.Timer_Start()
    End Sub

    <Fact>
    Public Sub Import_z_folderu_przenosi_zaimportowane_pliki_do_Wczytane()
        Dim Katalog As String = Path.Combine(Folder, "import")
        Directory.CreateDirectory(Path.Combine(Katalog, "Wczytane"))
        File.Copy(Zamowienie, Path.Combine(Katalog, "a.xml"))
        File.WriteAllText(Path.Combine(Katalog, "b.xml"), Inne_Zamowienie())
        ' An unknown payment form stops the generation, so this file stays.
        File.WriteAllText(Path.Combine(Katalog, "c.xml"), File.ReadAllText(Zamowienie).Replace("ZAM/", "ZAM/C").Replace("gotówka", "karta"))
        Rejestr_Zapisz("Folder plików na dysku", Katalog, False)

        Uruchom_Automat(Nowa_Form1("z Folderu"))
        Assert.True(Czekaj(Function() Directory.GetFiles(Path.Combine(Katalog, "Wczytane")).Length = 2))
        ' Two more seconds let further one-second passes run, showing that c.xml is left in place
        ' and not merely not reached yet.
        Czekaj(Function() False, 2)
        ' GetFiles lists no subfolders, so Wczytane does not appear here.
        Assert.Equal({"c.xml"}, Directory.GetFiles(Katalog).Select(AddressOf Path.GetFileName))
        ' The four documents are two from a.xml and two from b.xml; c.xml adds none.
        Assert.Equal(4, Firma().Tables("Dokumenty").Rows.Count)
    End Sub

    <Fact>
    Public Sub Import_z_FTP_pobiera_archiwizuje_i_kasuje_stare_pliki()
        Dim Serwer_Folder As String = Path.Combine(Folder, "ftp")
        Dim Archiwum As String = Path.Combine(Serwer_Folder, "Wczytane")
        Dim Lokalny As String = Path.Combine(Folder, "pobrane")
        Directory.CreateDirectory(Archiwum)
        Directory.CreateDirectory(Lokalny)
        File.Copy(Zamowienie, Path.Combine(Serwer_Folder, "a.xml"))
        File.WriteAllText(Path.Combine(Serwer_Folder, "b.xml"), Inne_Zamowienie())
        File.WriteAllText(Path.Combine(Archiwum, "stary.xml"), "")
        File.SetLastWriteTime(Path.Combine(Archiwum, "stary.xml"), Now.AddYears(-1))
        File.WriteAllText(Path.Combine(Archiwum, "dzisiejszy.xml"), "")

        ' Port 0 lets the system choose a free port; the listener is then stopped so the FTP
        ' server can bind to it.
        Dim Nasluch As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        Nasluch.Start()
        Dim Port As Integer = CType(Nasluch.LocalEndpoint, Net.IPEndPoint).Port
        Nasluch.Stop()
        ' pyftpdlib serves Serwer_Folder on that port for user jk with write access (-w), which
        ' the import needs in order to move and delete files there.
        Dim Serwer As Process = Process.Start("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -p " & Port & " -w -d " & Serwer_Folder & " -u jk -P haslo")
        Try
            ' Polls until the server accepts a TCP connection, for up to 10 s.
            Assert.True(Czekaj(Function()
                                   Try
                                       Using K As New Net.Sockets.TcpClient("127.0.0.1", Port)
                                           Return True
                                       End Using
                                   Catch ex As Exception
                                       Return False
                                   End Try
                               End Function, 10))
            Rejestr_Zapisz("Adres FTP", "ftp://127.0.0.1:" & Port & "/", False)
            Rejestr_Zapisz("Użytkownik FTP", "jk", False)
            Rejestr_Zapisz("Hasło FTP", "haslo", False)
            Rejestr_Zapisz("Katalog plików na dysku", Lokalny, False)
            ' With 1 day set, stary.xml, a year old, is deleted from the archive, and
            ' dzisiejszy.xml, written now, stays.
            Rejestr_Zapisz("Kasuj zaimportowane pliki starsze niż ilość dni:", "1", False)

            Uruchom_Automat(Nowa_Form1("z FTP"))
            ' The deletion marks that a pass has run; 30 s allows for the server to start and for
            ' the transfers.
            Assert.True(Czekaj(Function() Not File.Exists(Path.Combine(Archiwum, "stary.xml")), 30))
            Assert.Equal({"a.xml", "b.xml", "dzisiejszy.xml"}, Directory.GetFiles(Archiwum).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            ' The imported files left the server root for its Wczytane folder, which GetFiles does
            ' not list.
            Assert.Empty(Directory.GetFiles(Serwer_Folder))
            Assert.Equal({"a.xml", "b.xml"}, Directory.GetFiles(Lokalny).Select(AddressOf Path.GetFileName).OrderBy(Function(n) n))
            ' With a byte-order mark, so the reader takes it as UTF-8 whatever the system code page.
            Assert.Equal(Text.Encoding.UTF8.GetPreamble, File.ReadAllBytes(Path.Combine(Lokalny, "a.xml")).Take(3))
            Assert.Equal(4, Firma().Tables("Dokumenty").Rows.Count)
        Finally
            ' Runs in Finally so the server process stops even when an assertion fails.
            Serwer.Kill()
        End Try
    End Sub

End Class
