' A STAND-IN for the ERP's COM API (the objects of namespaces CDNHeal, CDNHlmn, CDNTwrb1 and
' OP_KASBOLib), not the ERP: only the members that the program and its library use.

Namespace CDNHeal

    Public Interface IKontrahent
        Property Akronim As String
        Property Nazwa1 As String
    End Interface

    Public Class Kontrahent
        Inherits CDNBase.Wiersz
        Implements IKontrahent

        Public Property Akronim As String Implements IKontrahent.Akronim
        Public Property Nazwa1 As String Implements IKontrahent.Nazwa1
        Public Property Nazwa2 As String
        Public Property Nazwa3 As String
        Public Property Nip As String
        Public Property NipKraj As String
        Public Property Export As Integer
        Public ReadOnly Property Adres As New Adres
    End Class

    Public Class Adres
        Public Property Ulica As String
        Public Property KodPocztowy As String
        Public Property Miasto As String
        Public Property Kraj As String

        Friend Sub Kopiuj_Do(ByVal Cel As Adres)
            For Each P As Reflection.PropertyInfo In GetType(Adres).GetProperties()
                P.SetValue(Cel, P.GetValue(Me))
            Next
        End Sub
    End Class

    Public Class NumerNIP
        Public Property NIPKraj As String
    End Class

    Public Class DefinicjaDokumentu
        Inherits CDNBase.Wiersz
        Public Property Symbol As String
    End Class

    Public Class Waluta
        Inherits CDNBase.Wiersz
        Public Property Symbol As String
    End Class

    ''' <summary>
    ''' An attribute of a document (Lp 0) or of its position Lp.
    ''' </summary>
    Public Class IAtrybut
        Inherits CDNBase.Wiersz
        Public Property DokId As Integer
        Public Property Lp As Integer
        Public Property Kod As String
        Public Property Wartosc As String
    End Class

End Namespace

Namespace CDNHlmn

    Public Class DokumentyHaMag
        Inherits CDNBase.ICollection
    End Class

    Public Class IDokumentHaMag
        Inherits CDNBase.Wiersz

        Private _Podmiot As CDNHeal.IKontrahent
        Private _Odbiorca As CDNHeal.IKontrahent

        Public Property Id As Integer
        Public Property NumerPelny As String
        Public Property Rodzaj As Integer
        Public Property TypDokumentu As Integer
        Public Property NumerObcy As String
        Public Property Bufor As Integer
        Public Property DataSprzedazy As Date
        Public Property DataWys As Date
        Public Property Termin As Date
        Public Property PodmiotKod As String
        Public Property PodNazwa1 As String
        Public Property PodNazwa2 As String
        Public Property PodNazwa3 As String
        Public ReadOnly Property PodAdres As New CDNHeal.Adres
        Public Property PodNipKraj As String
        Public Property OdbiorcaKod As String
        Public Property OdbNazwa1 As String
        Public Property OdbNazwa2 As String
        Public Property OdbNazwa3 As String
        Public ReadOnly Property OdbAdres As New CDNHeal.Adres
        Public Property OdbNipE As String
        Public Property OdbNipKraj As String
        Public Property OdbTelefon As String
        Public Property OdbEmail As String
        Public Property Export As Integer
        Public Property RozliczamPodatekWOSS As Integer
        Public Property Waluta As CDNHeal.Waluta
        Public Property FormaPlatnosci As OP_KASBOLib.FormaPlatnosci
        Public Property TypNB As Integer
        Public Property Uwagi As String
        Public ReadOnly Property Numerator As New OP_KASBOLib.Numerator

        ''' <summary>
        ''' Setting it copies the contractor's names, address, NIP country and Export.
        ''' </summary>
        Public Property Podmiot As CDNHeal.IKontrahent
            Get
                Return _Podmiot
            End Get
            Set(ByVal K As CDNHeal.IKontrahent)
                _Podmiot = K
                Dim Knt As CDNHeal.Kontrahent = CType(K, CDNHeal.Kontrahent)
                PodmiotKod = Knt.Akronim
                PodNazwa1 = Knt.Nazwa1
                PodNazwa2 = Knt.Nazwa2
                PodNazwa3 = Knt.Nazwa3
                PodNipKraj = Knt.NipKraj
                Export = Knt.Export
                Knt.Adres.Kopiuj_Do(PodAdres)
            End Set
        End Property

        ''' <summary>
        ''' Setting it copies the contractor's names, address and NIP country.
        ''' </summary>
        Public Property Odbiorca As CDNHeal.IKontrahent
            Get
                Return _Odbiorca
            End Get
            Set(ByVal K As CDNHeal.IKontrahent)
                _Odbiorca = K
                Dim Knt As CDNHeal.Kontrahent = CType(K, CDNHeal.Kontrahent)
                OdbiorcaKod = Knt.Akronim
                OdbNazwa1 = Knt.Nazwa1
                OdbNazwa2 = Knt.Nazwa2
                OdbNazwa3 = Knt.Nazwa3
                OdbNipKraj = Knt.NipKraj
                Knt.Adres.Kopiuj_Do(OdbAdres)
            End Set
        End Property

        ''' <summary>
        ''' The document's currency; PLN unless one is set.
        ''' </summary>
        Public ReadOnly Property WalutaSymbol As String
            Get
                Return If(Waluta Is Nothing, "PLN", Waluta.Symbol)
            End Get
        End Property

        Public ReadOnly Property FormaPlatnosciNazwa As String
            Get
                Return If(FormaPlatnosci Is Nothing, Nothing, FormaPlatnosci.Nazwa)
            End Get
        End Property

        Public ReadOnly Property PodNumerNIP As CDNHeal.NumerNIP
            Get
                Return New CDNHeal.NumerNIP With {.NIPKraj = PodNipKraj}
            End Get
        End Property

        Public ReadOnly Property OdbNumerNIP As CDNHeal.NumerNIP
            Get
                Return New CDNHeal.NumerNIP With {.NIPKraj = OdbNipKraj}
            End Get
        End Property

        Public ReadOnly Property Elementy As CDNBase.ICollection
            Get
                Return Sesja.Kolekcja(Of CDNBase.ICollection)("Elementy", GetType(IElementHaMag), Id)
            End Get
        End Property

        Public ReadOnly Property Atrybuty As CDNBase.ICollection
            Get
                Return Sesja.Kolekcja(Of CDNBase.ICollection)("Atrybuty", GetType(CDNHeal.IAtrybut), Id, 0)
            End Get
        End Property
    End Class

    Public Class IElementHaMag
        Inherits CDNBase.Wiersz
        Public Property DokId As Integer
        Public Property Lp As Integer
        Public Property TowarKod As String
        Public Property Ilosc As Double
        Public Property JM As String
        Public Property CenaT As Double
        Public Property Stawka As Double
        Public Property Flaga As Integer
        Public Property Opis As String

        Public ReadOnly Property Atrybuty As CDNBase.ICollection
            Get
                Return Sesja.Kolekcja(Of CDNBase.ICollection)("Atrybuty", GetType(CDNHeal.IAtrybut), DokId, Lp)
            End Get
        End Property
    End Class

End Namespace

Namespace CDNTwrb1

    Public Class Towary
        Inherits CDNBase.ICollection
    End Class

    Public Class Towar
        Inherits CDNBase.Wiersz
        Public Property Kod As String
        Public Property Nazwa As String
        Public Property EAN As String
    End Class

End Namespace

Namespace OP_KASBOLib

    Public Class Numerator
        Public Property DefinicjaDokumentu As CDNHeal.DefinicjaDokumentu
    End Class

    Public Class FormaPlatnosci
        Inherits CDNBase.Wiersz
        Public Property Nazwa As String
    End Class

End Namespace
