Public Module Form_Pusta_Module

    ''' <summary>
    ''' Sets the image and text of Forma's status bar; with no Forma it does nothing.
    ''' </summary>
    Public Sub TSL_Status_Ustaw_IkoneTekst(ByVal Forma As Form_Pusta, ByVal Ikona As Image, ByVal Tekst As String, Optional ByVal Czy_Odswiez As Boolean = False, Optional ByVal Czy_Kasuj_Tekst As Boolean = False)
        If Forma Is Nothing Then Return
        Forma.TSL_Status_Ustaw_Ikone(Ikona, Czy_Odswiez, Czy_Kasuj_Tekst)
        Forma.TSL_Status.Text = Tekst
    End Sub

End Module
