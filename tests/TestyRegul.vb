''' <summary>
''' The rules that reading a file rests on.
''' </summary>
Public Class TestyRegul

    Public Sub New()
        ' xUnit builds a new instance for each test, so Przygotuj runs before every test.
        Przygotuj()
    End Sub

    <Fact>
    Public Sub NIP_bez_kraju_i_stawka_zwolniona()
        Dim K As New JK_Struktury.Kontrahent_HA
        K.NIP_rozbij_na_NIP_i_kraj("de123456789")
        Assert.Equal({"DE", "123456789"}, {K.NipKraj, K.Nip})
        ' A NIP without a letter prefix leaves NipKraj empty, while "de" above is split off and
        ' upper-cased.
        K.NIP_rozbij_na_NIP_i_kraj("5250001009")
        Assert.Equal({"", "5250001009"}, {K.NipKraj, K.Nip})

        Dim P As New JK_Struktury.Dokument_HA_Class.Pozycja_HA
        ' A positive rate such as 0.5 gives flag 2, while zero and negative rates both give 1.
        Assert.Equal({2, 1, 1}, {P.Sprawdz_Flage_VAT(0.5), P.Sprawdz_Flage_VAT(0), P.Sprawdz_Flage_VAT(-1)})
    End Sub

    <Fact>
    Public Sub Mapowanie_JM_z_ustawienia_zastepuje_domyslne()
        Const Parametr As String = "Mapowanie JM <PCE^SZT#L^LITR#L.^LITR>"
        ' "pce" maps through PCE^SZT, unmapped "kg" passes unchanged, and blank " " falls back to
        ' "szt".
        Assert.Equal({"SZT", "kg", "szt"}, {"pce", "kg", " "}.Select(Function(j) Oddaj_Mapowanie_JM(j, "szt", Parametr, "PCE^SZT#L^LITR", False)))
        Rejestr_Zapisz(Parametr, "KG ^ KILOGRAM", False)
        ' The stored setting replaces the default list, so PCE stays PCE.
        Assert.Equal({"PCE", "KILOGRAM"}, {"PCE", "kg"}.Select(Function(j) Oddaj_Mapowanie_JM(j, "szt", Parametr, "PCE^SZT#L^LITR", False)))
    End Sub

    <Fact>
    Public Sub Kraj_UE_po_kodzie_lub_nazwie()
        ' Codes and names match regardless of case and surrounding spaces, and non-EU or Nothing
        ' yields "".
        Assert.Equal({"DE", "DE", "LV", "", ""}, {"de", "Niemcy", " łotwa ", "US", Nothing}.Select(AddressOf JK_Oddaj_Kraj_UE_ISO))
    End Sub

End Class
