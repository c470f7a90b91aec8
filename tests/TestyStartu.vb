''' <summary>
''' The start: Form1 connects to the company and binds the automat; a wrong company brings the
''' login window.
''' </summary>
Public Class TestyStartu

    Public Sub New()
        Przygotuj()
    End Sub

    <Fact>
    Public Sub Start_laczy_z_firma_i_wiaze_automat_z_importem_z_folderu()
        Dim Katalog As String = Path.Combine(Folder, "import")
        Directory.CreateDirectory(Katalog)
        File.Copy(Zamowienie, Path.Combine(Katalog, "a.xml"))
        Rejestr_Zapisz("Folder plików na dysku", Katalog, False)

        Dim F As Form1 = Nowa_Form1("z Folderu")
        Assert.True(F.Tag)
        Assert.False(F._load)

        ' The bound action is the folder import: the file is read and, in demo mode, stays.
        CType(GetType(JK_Automat).GetField("WykonajAkcjeEvent", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(F.JK_Automat1), [Delegate]).DynamicInvoke()
        Assert.Equal("Wersja DEMO NIE zapisuje dokumentów do Optimy!", Statusy().Single.Text)
        Assert.True(File.Exists(Path.Combine(Katalog, "a.xml")))
    End Sub

    <Fact>
    Public Sub Zla_firma_otwiera_okno_logowania()
        Dim Forma As New Form_Pusta
        Rejestr_Zapisz("Firma Optimy", "NIE_MA", False)
        Odpowiedz("Logowanie", "OK", Sub(f) Wszystkie(f).Single(Function(c) c.Name = "Firma Optimy").Text = "TEST")
        Ustal_Connection(Forma, "KB;KP", True)
        Assert.True(Forma.Tag)
        Assert.Equal("TEST", Rejestr_Odczytaj("Firma Optimy", False))

        Rejestr_Zapisz("Firma Optimy", "NIE_MA", False)
        Odpowiedz("Logowanie", "Anuluj")
        Ustal_Connection(Forma, "KB;KP", True)
        Assert.False(Forma.Tag)
    End Sub

End Class
