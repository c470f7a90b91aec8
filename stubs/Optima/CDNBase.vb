' A STAND-IN for the ERP's COM API (namespace CDNBase), not the ERP: the ERP cannot run here.
' A company is the DataSet file Optima\<Firma>.xml beside the running program (its schema types
' the columns for the filters); a session works on its own copy and Save writes it back.

Namespace CDNBase

    Public Class ApplicationClass
        Private Zablokowana As Boolean

        Public Sub LockApp()
            Zablokowana = True
        End Sub

        Public Sub UnlockApp()
            Zablokowana = False
        End Sub

        ''' <summary>
        ''' Fails unless the application is locked, or when the company has no file.
        ''' </summary>
        Public Function Login(ByVal Operator_ As String, ByVal Haslo As String, ByVal Firma As String, ByVal Moduly As String) As ILogin
            Dim Plik As String = Path.Combine(Path.GetDirectoryName(GetType(ApplicationClass).Assembly.Location), "Optima", Firma & ".xml")
            If Not Zablokowana Then Throw New InvalidOperationException("Brak LockApp przed logowaniem.")
            If Not File.Exists(Plik) Then Throw New FileNotFoundException("Nie ma firmy " & Firma & ".", Plik)
            Return New ILogin With {.Plik = Plik}
        End Function
    End Class

    Public Class ILogin
        Friend Plik As String

        Public Function CreateSession() As AdoSession
            Return New AdoSession(Plik)
        End Function
    End Class

    Public Class AdoSession
        Private ReadOnly Plik As String
        Private ReadOnly Dane As New DataSet
        ''' <summary>
        ''' The object of each row that this session has handed out.
        ''' </summary>
        Private ReadOnly Obiekty As New Dictionary(Of DataRow, Wiersz)

        Friend Sub New(ByVal Plik As String)
            Me.Plik = Plik
            Dane.ReadXml(Plik)
        End Sub

        Public Function CreateObject(ByVal ProgId As String, Optional ByVal Parametr As Object = Nothing) As Object
            Select Case ProgId
                Case "CDN.Kontrahenci" : Return Kolekcja(Of ICollection)("Kontrahenci", GetType(CDNHeal.Kontrahent))
                Case "CDN.DokumentyHaMag" : Return Kolekcja(Of CDNHlmn.DokumentyHaMag)("Dokumenty", GetType(CDNHlmn.IDokumentHaMag))
                Case "CDN.DefinicjeDokumentow" : Return Kolekcja(Of ICollection)("DefinicjeDokumentow", GetType(CDNHeal.DefinicjaDokumentu))
                Case "CDN.Waluty" : Return Kolekcja(Of ICollection)("Waluty", GetType(CDNHeal.Waluta))
                Case "CDN.FormyPlatnosci" : Return Kolekcja(Of ICollection)("FormyPlatnosci", GetType(OP_KASBOLib.FormaPlatnosci))
                Case "CDN.Towary" : Return Kolekcja(Of CDNTwrb1.Towary)("Towary", GetType(CDNTwrb1.Towar))
            End Select
            Throw New ArgumentException("Nieznany obiekt " & ProgId & ".")
        End Function

        ''' <summary>
        ''' The rows of Tabela; with DokId, only those of that document (and with Lp, of that
        ''' position).
        ''' </summary>
        Friend Function Kolekcja(Of T As {ICollection, New})(ByVal Tabela As String, ByVal Typ As Type, Optional ByVal DokId As Integer = -1, Optional ByVal Lp As Integer = -1) As T
            Return New T With {.Sesja = Me, .Tabela = Dane.Tables(Tabela), .Typ = Typ, .DokId = DokId, .Lp = Lp}
        End Function

        Friend Function Obiekt(ByVal W As DataRow, ByVal Typ As Type) As Wiersz
            If Not Obiekty.ContainsKey(W) Then
                Dim O As Wiersz = CType(Activator.CreateInstance(Typ), Wiersz)
                O.Sesja = Me
                Wiersz.Przepisz(O, W, False)
                Obiekty(W) = O
            End If
            Return Obiekty(W)
        End Function

        ''' <summary>
        ''' Writes what the objects hold into their rows.
        ''' </summary>
        Friend Sub Przepisz_Obiekty()
            For Each O As KeyValuePair(Of DataRow, Wiersz) In Obiekty
                Wiersz.Przepisz(O.Value, O.Key, True)
            Next
        End Sub

        ''' <summary>
        ''' Numbers the new documents Symbol/N/yyyy (of their definition and date) and writes the
        ''' company file.
        ''' </summary>
        Public Sub Save()
            Przepisz_Obiekty()
            Dim Dokumenty As DataTable = Dane.Tables("Dokumenty")
            For Each O As KeyValuePair(Of DataRow, Wiersz) In Obiekty.Where(Function(x) TypeOf x.Value Is CDNHlmn.IDokumentHaMag)
                Dim D As CDNHlmn.IDokumentHaMag = CType(O.Value, CDNHlmn.IDokumentHaMag)
                If D.NumerPelny <> "" Then Continue For
                Dim Symbol As String = D.Numerator.DefinicjaDokumentu.Symbol & "/"
                Dim Rok As String = "/" & D.DataWys.Year
                Dim N As Integer = Dokumenty.Rows.Cast(Of DataRow).Count(Function(r) r("NumerPelny").ToString.StartsWith(Symbol) AndAlso r("NumerPelny").ToString.EndsWith(Rok))
                D.NumerPelny = Symbol & (N + 1) & Rok
                Wiersz.Przepisz(D, O.Key, True)
            Next
            Dane.WriteXml(Plik, XmlWriteMode.WriteSchema)
        End Sub
    End Class

    ''' <summary>
    ''' A collection of the company's objects. Item takes a filter in DataTable.Select syntax on
    ''' the file's column names and throws when nothing matches.
    ''' </summary>
    Public Class ICollection
        Implements IEnumerable

        Friend Sesja As AdoSession
        Friend Tabela As DataTable
        Friend Typ As Type
        Friend DokId As Integer = -1
        Friend Lp As Integer = -1

        Default Public ReadOnly Property Item(ByVal Filtr As String) As Object
            Get
                Sesja.Przepisz_Obiekty()
                Dim W As DataRow = Tabela.Select(Filtr).FirstOrDefault(AddressOf Nalezy)
                If W Is Nothing Then Throw New KeyNotFoundException("Nie znaleziono: " & Filtr)
                Return Sesja.Obiekt(W, Typ)
            End Get
        End Property

        ''' <summary>
        ''' A document gets the next Id, a position of a document the next Lp.
        ''' </summary>
        Public Function AddNew(Optional ByVal Parametr As Object = Nothing) As Object
            Dim W As DataRow = Tabela.NewRow()
            If Tabela.Columns.Contains("Id") Then W("Id") = Tabela.Rows.Count + 1
            If DokId >= 0 Then
                W("DokId") = DokId
                W("Lp") = If(Lp >= 0, Lp, Tabela.Select().Count(AddressOf Nalezy) + 1)
            End If
            Tabela.Rows.Add(W)
            Return Sesja.Obiekt(W, Typ)
        End Function

        Private Function Nalezy(ByVal W As DataRow) As Boolean
            Return DokId < 0 OrElse (CInt(W("DokId")) = DokId AndAlso (Lp < 0 OrElse CInt(W("Lp")) = Lp))
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return Tabela.Select().Where(AddressOf Nalezy).Select(Function(W) Sesja.Obiekt(W, Typ)).ToList.GetEnumerator
        End Function
    End Class

    ''' <summary>
    ''' An object that stands for a row: each property is the column whose caption is its name
    ''' (an address adds its own properties as Name_Property).
    ''' </summary>
    Public MustInherit Class Wiersz
        Friend Sesja As AdoSession

        Friend Shared Sub Przepisz(ByVal O As Object, ByVal W As DataRow, ByVal Do_Wiersza As Boolean, Optional ByVal Prefiks As String = "")
            For Each P As Reflection.PropertyInfo In O.GetType.GetProperties()
                If P.PropertyType Is GetType(CDNHeal.Adres) Then
                    Przepisz(P.GetValue(O), W, Do_Wiersza, P.Name & "_")
                    Continue For
                End If
                Dim K As DataColumn = W.Table.Columns.Cast(Of DataColumn).FirstOrDefault(Function(c) c.Caption = Prefiks & P.Name)
                If K Is Nothing Then Continue For
                If Do_Wiersza Then
                    W(K) = If(P.GetValue(O), DBNull.Value)
                ElseIf P.CanWrite AndAlso Not IsDBNull(W(K)) Then
                    P.SetValue(O, W(K))
                End If
            Next
        End Sub
    End Class

End Namespace
