<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Test helpers: fresh settings and a fresh copy of the DEMO company (TEST) for every test, the
''' program's own Form1, the message loop, and the windows that a test has to answer.
''' </summary>
Public Module Pomoc

    Public ReadOnly Folder As String = Path.Combine(Path.GetTempPath, "JK_testy")
    Public ReadOnly Zamowienie As String = Path.Combine(Path.GetDirectoryName(GetType(Pomoc).Assembly.Location), "Zamowienie.xml")
    Private ReadOnly Firma_Plik As String = Path.Combine(Path.GetDirectoryName(GetType(CDNBase.ApplicationClass).Assembly.Location), "Optima", "TEST.xml")

    Public Sub Przygotuj()
        Microsoft.Win32.Registry.CurrentUser.DeleteSubKeyTree("Software\JK\" & Assembly.GetEntryAssembly.GetName.Name, False)
        If Directory.Exists(Folder) Then Directory.Delete(Folder, True)
        Directory.CreateDirectory(Folder)
        File.Copy(Path.Combine(Path.GetDirectoryName(Firma_Plik), "DEMO.xml"), Firma_Plik, True)
        Rejestr_Zapisz("Firma Optimy", "TEST", False)
        Rejestr_Zapisz("Ścieżka do plików LOG", Folder, False)
        _Czy_Wersja_Demo = True
    End Sub

    ''' <summary>
    ''' A new default instance of Form1: the one that GenerujDokumenty_RO reaches as Form1.
    ''' </summary>
    Public Function Nowa_Form1(Optional Importuj_z As String = "z Folderu") As Form1
        Rejestr_Zapisz("Importuj pliki z", Importuj_z, False)
        JK_Import_RO_MilaFen.My.MyProject.Forms.Form1 = Nothing
        Dim F As Form1 = JK_Import_RO_MilaFen.My.MyProject.Forms.Form1
        F.Show()
        Return F
    End Function

    Public Function Wywolaj(O As Object, Metoda As String, ParamArray Argumenty() As Object) As Object
        Return O.GetType.GetMethod(Metoda, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(O, Argumenty)
    End Function

    Public Function Firma() As DataSet
        Dim D As New DataSet
        D.ReadXml(Firma_Plik)
        Return D
    End Function

    Public Function Czekaj(Warunek As Func(Of Boolean), Optional Sekundy As Integer = 20) As Boolean
        Dim Koniec As Date = Now.AddSeconds(Sekundy)
        Do Until Warunek() OrElse Now > Koniec
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        Loop
        Return Warunek()
    End Function

    Public Function Wszystkie(C As Control) As IEnumerable(Of Control)
        Return C.Controls.Cast(Of Control).SelectMany(Function(x) Wszystkie(x).Prepend(x))
    End Function

    Public Function Okno(Nazwa As String) As Form
        Return Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = Nazwa AndAlso f.Visible)
    End Function

    ''' <summary>
    ''' The lines of the status window with their colours.
    ''' </summary>
    Public Function Statusy() As List(Of ListViewItem)
        Return Wszystkie(Okno("Form_Status")).OfType(Of ListView).Single.Items.Cast(Of ListViewItem).ToList
    End Function

    ''' <summary>
    ''' Each of the next Ile times the window Nazwa opens (a modal one blocks the test), Wypelnij
    ''' may fill it, then its button Przycisk is clicked. Returns the windows' buttons.
    ''' </summary>
    Public Function Odpowiedz(Nazwa As String, Przycisk As String, Optional Wypelnij As Action(Of Form) = Nothing, Optional Ile As Integer = 1) As List(Of String)
        Dim Przyciski As New List(Of String)
        Dim Zegar As New Timer With {.Interval = 100, .Enabled = True}
        AddHandler Zegar.Tick, Sub()
                                   Dim F As Form = Okno(Nazwa)
                                   If F Is Nothing Then Return
                                   Ile -= 1
                                   If Ile = 0 Then Zegar.Stop()
                                   If Wypelnij IsNot Nothing Then Wypelnij(F)
                                   Dim B As List(Of Button) = Wszystkie(F).OfType(Of Button).ToList
                                   Przyciski.AddRange(B.Select(Function(x) x.Text))
                                   B.First(Function(x) x.Text = Przycisk).PerformClick()
                               End Sub
        Return Przyciski
    End Function

End Module
