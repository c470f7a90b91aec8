''' <summary>
''' The data read from an order file before it is written to Optima: a list of documents, each
''' with its payer, recipient, positions and attributes.
''' </summary>
Public Module JK_Struktury

    ''' <summary>
    ''' Kontrola_Duplikacji_RO_TrN_NumerObcy removes from Dokumenty_HA each document whose
    ''' NumerPelny is already an RO's NumerObcy, so only the ones left reach Optima.
    ''' </summary>
    Public Class Dokumenty_HA_Class
        Public Dokumenty_HA As New List(Of Dokument_HA_Class)

        Public Sub AddNew(ByVal Dokument As Dokument_HA_Class)
            Dokumenty_HA.Add(Dokument)
        End Sub
    End Class

    Public Class Dokument_HA_Class
        Public NumerPelny As String
        Public Data_Wystawienia As Date
        Public Data_Operacji As Date
        Public Termin As Date
        Public FormaPlat As String
        Public Waluta As String
        Public RazemNetto As Double
        Public RazemVAT As Double
        Public RazemBrutto As Double
        Public Opis As String
        ''' <summary>
        ''' JK_OPT_Dodaj_KNT gives the Optima contractor this payer's Nip as its Akronim, so Nip
        ''' should be filled before that call.
        ''' </summary>
        Public Platnik As New Kontrahent_HA
        Public Odbiorca As New Kontrahent_HA
        ''' <summary>
        ''' A value here may be 1024 characters long per attribute, against 100 on a position.
        ''' </summary>
        Public Atrybuty As New List(Of Atrybuty_Class.Atrybut)
        Public Pozycje As New List(Of Pozycja_HA)

        Public Sub Atrybuty_AddNew(ByVal Atrybut As Atrybuty_Class.Atrybut)
            Atrybuty.Add(Atrybut)
        End Sub

        Public Sub DodajPozycje(ByVal Pozycja As Pozycja_HA)
            Pozycje.Add(Pozycja)
        End Sub

        Public Class Pozycja_HA
            Public KodTowaru As String
            Public Nazwa As String
            Public EAN As String
            Public Opis As String
            Public JM As String
            Public Ilosc As Double
            Public CenaT As Double
            Public StawkaVAT As Double
            ''' <summary>
            ''' Written as the element's Flaga beside StawkaVAT; nothing here sets it, so the reader
            ''' must fill it, e.g. from Sprawdz_Flage_VAT.
            ''' </summary>
            Public StawkaVAT_FLAGA As Integer
            Public Atrybuty As New Atrybuty_Class

            ''' <summary>
            ''' 2 (taxed) for a rate above 0, else 1 (exempt).
            ''' </summary>
            Public Function Sprawdz_Flage_VAT(ByVal Stawka As Double) As Integer
                ' E.g. 23 gives 2; 0 or a negative rate gives 1.
                Return If(Stawka > 0, 2, 1)
            End Function
        End Class
    End Class

    ''' <summary>
    ''' The payer or recipient of a document, as given in the file.
    ''' </summary>
    Public Class Kontrahent_HA
        Public Nazwa1 As String
        Public Nazwa2 As String
        Public Nazwa3 As String
        Public Nip As String
        ''' <summary>
        ''' An empty NipKraj or "PL" makes the contractor domestic (Export 0); it is uppercased on
        ''' writing.
        ''' </summary>
        Public NipKraj As String
        Public Adres As New Adres_HA

        ''' <summary>
        ''' "PL1234567890" gives NipKraj "PL" and Nip "1234567890".
        ''' </summary>
        Public Sub NIP_rozbij_na_NIP_i_kraj(ByVal Tekst As String)
            Dim i As Integer = 0
            ' Every leading letter counts, not just two: "ATU12345678" gives NipKraj "ATU" and Nip
            ' "12345678". A leading space stops the loop at once, so " PL1" keeps NipKraj "" and
            ' the whole text as Nip.
            Do While i < Tekst.Length AndAlso Char.IsLetter(Tekst(i))
                i += 1
            Loop
            NipKraj = Tekst.Substring(0, i).ToUpper
            Nip = Tekst.Substring(i)
        End Sub
    End Class

    Public Class Adres_HA
        Public Ulica As String
        Public KodPocztowy As String
        Public Miasto As String
        Public Kraj As String
        Public Telefon As String
        Public Email As String
    End Class

    Public Class Atrybuty_Class
        Public Atrybuty As New List(Of Atrybut)

        Public Enum Atrybut_Typ
            _String
        End Enum

        Public Sub DodajAtrybut(ByVal Atrybut As Atrybut)
            Atrybuty.Add(Atrybut)
        End Sub

        Public Class Atrybut
            Public Kod As String
            ''' <summary>
            ''' Nothing is written as "", since String.Concat turns it into an empty string.
            ''' </summary>
            Public Wartosc As String
            Public Typ As Atrybut_Typ
        End Class
    End Class

End Module
