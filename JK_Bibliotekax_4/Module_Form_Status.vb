''' <summary>
''' The status window: the lines that the jobs report, coloured by a leading #C (red), #Z (green),
''' #N (blue), #S (grey) or #P (purple), which is not shown.
''' </summary>
Public Module Module_Form_Status

    Private _Form_Status As Form
    Private _Lista As ListView

    Private Function Lista() As ListView
        If _Form_Status Is Nothing OrElse _Form_Status.IsDisposed Then
            _Form_Status = New Form With {.Name = "Form_Status", .Text = "Status", .Size = New Size(640, 360), .ShowInTaskbar = False}
            _Lista = New ListView With {.Dock = DockStyle.Fill, .View = View.Details, .HeaderStyle = ColumnHeaderStyle.None, .FullRowSelect = True}
            _Lista.Columns.Add("", 610)
            _Form_Status.Controls.Add(_Lista)
        End If
        Return _Lista
    End Function

    ''' <summary>
    ''' Adds a line, and shows the window when Czy_Pokaz. Prefiks goes before the line,
    ''' Czy_Do_LOGu writes it to the LOG too, Czy_Odswiez repaints at once.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis(ByVal Opis As String, Optional ByVal Czy_Pokaz As Boolean = True, Optional ByVal Prefiks As String = "", Optional ByVal Czy_Do_LOGu As Boolean = False, Optional ByVal Czy_Odswiez As Boolean = False)
        Dim Kolor As Color = Color.Black
        Select Case Left(Opis, 2)
            Case "#C" : Kolor = Color.Red
            Case "#Z" : Kolor = Color.Green
            Case "#N" : Kolor = Color.Blue
            Case "#S" : Kolor = Color.Gray
            Case "#P" : Kolor = Color.Purple
        End Select
        If Kolor <> Color.Black Then Opis = Opis.Substring(2)

        Dim Wiersz As ListViewItem = Lista().Items.Add(Prefiks & Opis)
        Wiersz.ForeColor = Kolor
        Wiersz.EnsureVisible()
        If Czy_Do_LOGu Then LOG_Zapisz_do_LOGu(Prefiks & Opis, "", LOG_Parametr)
        If Czy_Pokaz Then _Form_Status.Show()
        If Czy_Odswiez Then Application.DoEvents()
    End Sub

    Public Sub Form_Status_Kasuj_Poprzedne_Statusy()
        Lista().Items.Clear()
    End Sub

    ''' <summary>
    ''' The debug log: to the LOG only.
    ''' </summary>
    Public Sub Form_Status_Dodaj_Opis_Debug(ByVal Opis As String)
        LOG_Zapisz_do_LOGu(Opis, "", LOG_Parametr)
    End Sub

End Module
