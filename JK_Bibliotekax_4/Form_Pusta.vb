''' <summary>
''' The base window of the programs: the menu with "Opcje", the options panel and the status bar.
''' </summary>
Public Class Form_Pusta
    Inherits Form

    Protected MenuStrip_Pusta As New MenuStrip
    Protected StatusStrip_Pusta As New StatusStrip
    Public TSL_Status As New ToolStripStatusLabel With {.Spring = True, .TextAlign = ContentAlignment.MiddleLeft}

    ''' <summary>
    ''' The options panel, hidden until "Opcje".
    ''' </summary>
    Public _Form_Opcje As New Form_Opcje With {.Visible = False}

    Public Sub New()
        MenuStrip_Pusta.Items.Add("Opcje", Nothing, Sub() _Form_Opcje.Pokaz())
        StatusStrip_Pusta.Items.Add(TSL_Status)
        Controls.AddRange({_Form_Opcje, StatusStrip_Pusta, MenuStrip_Pusta})
        MainMenuStrip = MenuStrip_Pusta
    End Sub

    ''' <summary>
    ''' Sets the status image; Czy_Odswiez repaints the bar at once, Czy_Kasuj_Tekst clears its text.
    ''' </summary>
    Public Sub TSL_Status_Ustaw_Ikone(ByVal Ikona As Image, Optional ByVal Czy_Odswiez As Boolean = False, Optional ByVal Czy_Kasuj_Tekst As Boolean = False)
        TSL_Status.Image = Ikona
        If Czy_Kasuj_Tekst Then TSL_Status.Text = ""
        If Czy_Odswiez Then StatusStrip_Pusta.Refresh()
    End Sub

End Class

''' <summary>
''' The grid of every registered parameter (group, name, value; a drop-down where it has a value
''' list). "Zapisz" saves each value, "Zamknij" hides the panel.
''' </summary>
Public Class Form_Opcje
    Inherits UserControl

    Private Siatka As New DataGridView With {.Dock = DockStyle.Fill, .AllowUserToAddRows = False, .RowHeadersVisible = False,
                                             .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    Public Sub New()
        Siatka.Columns.Add("Grupa", "Grupa")
        Siatka.Columns.Add("Nazwa", "Nazwa")
        Siatka.Columns.Add("Wartosc", "Wartość")
        Siatka.Columns(0).ReadOnly = True
        Siatka.Columns(1).ReadOnly = True
        Dim Przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 32, .FlowDirection = FlowDirection.RightToLeft}
        Dim Zamknij As New Button With {.Text = "Zamknij"}
        Dim Zapisz As New Button With {.Text = "Zapisz"}
        AddHandler Zamknij.Click, Sub() Visible = False
        AddHandler Zapisz.Click, AddressOf Zapisz_Click
        Przyciski.Controls.AddRange({Zamknij, Zapisz})
        Controls.AddRange({Siatka, Przyciski})
    End Sub

    Public Sub Pokaz()
        Siatka.Rows.Clear()
        For Each P As Parametr In MyApp_Par_Dodatkowe.Parametry.OrderBy(Function(x) x.Grupa)
            Dim Wartosc As String = Rejestr_Odczytaj(P.Nazwa, False).ToString
            Dim i As Integer = Siatka.Rows.Add(P.Grupa, P.Nazwa, Wartosc)
            If P.Wartosci IsNot Nothing Then
                Dim Lista As New DataGridViewComboBoxCell
                Lista.Items.AddRange(P.Wartosci)
                If Not P.Wartosci.Contains(Wartosc) Then Lista.Items.Add(Wartosc)
                Lista.Value = Wartosc
                Siatka(2, i) = Lista
            End If
        Next
        Dock = DockStyle.Fill
        Visible = True
        BringToFront()
    End Sub

    Private Sub Zapisz_Click(sender As Object, e As EventArgs)
        Siatka.EndEdit()
        For Each W As DataGridViewRow In Siatka.Rows
            Rejestr_Zapisz(W.Cells(1).Value, W.Cells(2).Value, False)
        Next
    End Sub

End Class
