''' <summary>
''' The program's settings: the list of registered parameters (shown in the options panel) and
''' their values in the registry key Software\JK\&lt;program name&gt;.
''' </summary>
Public Module JK_Rejestry

    Public MyApp_Par_Dodatkowe As New Parametry_Class

    Public Class Parametr
        Public Nazwa As String
        Public Wartosc_Domyslna As String
        Public Grupa As String
        Public Wartosci() As String
        Public Opis As String
    End Class

    Public Class Parametry_Class
        Public Parametry As New List(Of Parametr)

        ''' <summary>
        ''' Adding a name again replaces it.
        ''' </summary>
        Public Sub AddNew(ByVal Nazwa As String, ByVal Wartosc_Domyslna As String, ByVal Grupa As String, Optional ByVal Wartosci() As String = Nothing, Optional ByVal Opis As String = Nothing)
            Parametry.RemoveAll(Function(p) p.Nazwa = Nazwa)
            Parametry.Add(New Parametr With {.Nazwa = Nazwa, .Wartosc_Domyslna = Wartosc_Domyslna, .Grupa = Grupa, .Wartosci = Wartosci, .Opis = Opis})
        End Sub
    End Class

    Friend Function Nazwa_Programu() As String
        Return Reflection.Assembly.GetEntryAssembly.GetName.Name
    End Function

    ''' <summary>
    ''' HKCU, or HKLM when Globalnie.
    ''' </summary>
    Private Function Klucz(ByVal Globalnie As Boolean) As RegistryKey
        Return If(Globalnie, Registry.LocalMachine, Registry.CurrentUser).CreateSubKey("Software\JK\" & Nazwa_Programu())
    End Function

    Public Sub Rejestr_Zapisz(ByVal Nazwa As String, ByVal Wartosc As Object, ByVal Globalnie As Boolean)
        Using k As RegistryKey = Klucz(Globalnie)
            k.SetValue(Nazwa, String.Concat(Wartosc, ""))
        End Using
    End Sub

    ''' <summary>
    ''' A value never saved reads as the registered default, or "" for a name not registered.
    ''' </summary>
    Public Function Rejestr_Odczytaj(ByVal Nazwa As String, ByVal Globalnie As Boolean) As Object
        Dim p As Parametr = MyApp_Par_Dodatkowe.Parametry.Find(Function(x) x.Nazwa = Nazwa)
        Using k As RegistryKey = Klucz(Globalnie)
            Return k.GetValue(Nazwa, If(p Is Nothing, "", p.Wartosc_Domyslna))
        End Using
    End Function

End Module
