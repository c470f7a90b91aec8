''' <summary>
''' Small helpers shared by the programs.
''' </summary>
Public Module Module_JK_Funkcje

    ''' <summary>
    ''' Appends Znak unless Tekst already ends with it.
    ''' </summary>
    Public Function JK_LastChar(ByVal Tekst As String, ByVal Znak As String) As String
        Return If(Tekst.EndsWith(Znak), Tekst, Tekst & Znak)
    End Function

    ''' <summary>
    ''' Encodes Tekst with Klucz ("" takes a fixed key); with Czy_Koduj False the text is returned
    ''' as it is. Only this direction exists.
    ''' </summary>
    Public Function JK_Kr(ByVal Tekst As String, ByVal Czy_Koduj As Boolean, ByVal Klucz As String) As String
        If Not Czy_Koduj Then Return Tekst
        If Klucz = "" Then Klucz = "JK_Bibliotekax_4"
        Dim Bajty As Byte() = Text.Encoding.UTF8.GetBytes(Tekst)
        Dim K As Byte() = Text.Encoding.UTF8.GetBytes(Klucz)
        For i As Integer = 0 To Bajty.Length - 1
            Bajty(i) = CByte((Bajty(i) + K(i Mod K.Length) + i) Mod 256)
        Next
        Return Convert.ToBase64String(Bajty)
    End Function

    ''' <summary>
    ''' The text is saved as UTF-8, so a declared encoding="windows-1250" becomes encoding="utf-8".
    ''' </summary>
    Public Function JK_Konwertuj_Tekst_WIN_UTF8(ByVal Tekst As String) As String
        Return Regex.Replace(Tekst, "encoding\s*=\s*([""'])windows-1250\1", "encoding=""utf-8""", RegexOptions.IgnoreCase)
    End Function

    Public Sub JK_Redukuj_Pamiec()
        GC.Collect()
        GC.WaitForPendingFinalizers()
    End Sub

    ''' <summary>
    ''' The wait cursor while busy.
    ''' </summary>
    Public Sub JK_Powiedz(ByVal Czy_Zajety As Boolean)
        Cursor.Current = If(Czy_Zajety, Cursors.WaitCursor, Cursors.Default)
    End Sub

    ''' <summary>
    ''' Does nothing: a place for a breakpoint.
    ''' </summary>
    Public Sub oo()
    End Sub

End Module
