''' <summary>
''' Countries of the European Union.
''' </summary>
Public Module JK_NIP

    Private ReadOnly Kraje_UE As String() = {
        "AT Austria", "BE Belgia", "BG Bułgaria", "HR Chorwacja", "CY Cypr", "CZ Czechy", "DK Dania",
        "EE Estonia", "FI Finlandia", "FR Francja", "GR Grecja", "ES Hiszpania", "NL Holandia",
        "IE Irlandia", "LT Litwa", "LU Luksemburg", "LV Łotwa", "MT Malta", "DE Niemcy", "PL Polska",
        "PT Portugalia", "RO Rumunia", "SK Słowacja", "SI Słowenia", "SE Szwecja", "HU Węgry", "IT Włochy"}

    ''' <summary>
    ''' The ISO code of an EU country given by its code or Polish name, else "".
    ''' </summary>
    Public Function JK_Oddaj_Kraj_UE_ISO(ByVal Kraj As String) As String
        Dim K As String = String.Concat(Kraj, "").Trim.ToUpper
        For Each Wpis As String In Kraje_UE
            If K = Wpis.Substring(0, 2) OrElse K = Wpis.Substring(3).ToUpper Then Return Wpis.Substring(0, 2)
        Next
        Return ""
    End Function

End Module
