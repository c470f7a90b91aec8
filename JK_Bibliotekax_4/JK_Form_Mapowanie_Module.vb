''' <summary>
''' Maps the units of measure of a file to those of Optima.
''' </summary>
Public Module JK_Form_Mapowanie_Module

    ''' <summary>
    ''' The mapping is FROM^TO pairs joined by # in the setting Parametr (empty: Mapowanie_Domyslne),
    ''' matched case-insensitively. No match gives JM; an empty JM gives Domyslna. No mapping window
    ''' exists here, so Czy_Okno is not used.
    ''' </summary>
    Public Function Oddaj_Mapowanie_JM(ByVal JM As String, ByVal Domyslna As String, ByVal Parametr As String, ByVal Mapowanie_Domyslne As String, ByVal Czy_Okno As Boolean) As String
        If JM.Trim = "" Then Return Domyslna
        Dim Mapowanie As String = Rejestr_Odczytaj(Parametr, False).ToString.Trim
        If Mapowanie = "" Then Mapowanie = Mapowanie_Domyslne
        For Each Para As String In Mapowanie.Split("#"c)
            Dim Z As String() = Para.Split("^"c)
            If Z.Length = 2 AndAlso Z(0).Trim.ToUpper = JM.Trim.ToUpper Then Return Z(1).Trim
        Next
        Return JM
    End Function

End Module
