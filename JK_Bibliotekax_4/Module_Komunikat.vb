''' <summary>
''' A message window with up to three buttons.
''' </summary>
Public Module Module_Komunikat

    Public Enum _Tlo
        _White
    End Enum

    Public Enum _Ikona
        _PZM_Error_32x32
    End Enum

    ''' <summary>
    ''' The word between the underscores is the button's text when none is given.
    ''' </summary>
    Public Enum _Button_Ikona
        _Brak
        _Zamknij_16x16
    End Enum

    ''' <summary>
    ''' A button shows unless its text is "" and its icon _Brak. A result of -1 gives the button no
    ''' result of its own; the third button cancels. Zamknij_po_s closes the window after that many
    ''' seconds (-1 never).
    ''' </summary>
    Public Function JK_Komunikat(ByVal Tlo As _Tlo, ByVal Ikona As _Ikona, ByVal Tytul As String, ByVal Tekst As String,
                                 ByVal Przycisk1_Tekst As String, ByVal Przycisk1_Ikona As _Button_Ikona,
                                 ByVal Przycisk2_Tekst As String, ByVal Przycisk2_Ikona As _Button_Ikona,
                                 ByVal Czy_Modalny As Boolean, ByVal Zamknij_po_s As Integer,
                                 ByVal Przycisk1_Wynik As DialogResult, ByVal Przycisk2_Wynik As DialogResult,
                                 ByVal Przycisk3_Tekst As String, ByVal Przycisk3_Ikona As _Button_Ikona,
                                 ByVal Wlasciciel As Form) As DialogResult
        Dim Okno As New Form With {.Name = "JK_Komunikat", .Text = Tytul, .BackColor = Color.FromName(Tlo.ToString.TrimStart("_"c)),
                                   .ClientSize = New Size(420, 160), .StartPosition = FormStartPosition.CenterScreen, .FormBorderStyle = FormBorderStyle.FixedDialog}
        Dim Przyciski As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .Height = 36, .FlowDirection = FlowDirection.RightToLeft}
        ' _PZM_Error_32x32 is the only icon.
        Okno.Controls.Add(New Label With {.Text = Tekst, .Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleLeft, .Padding = New Padding(0, 0, 8, 0)})
        Okno.Controls.Add(New PictureBox With {.Image = SystemIcons.Error.ToBitmap, .Dock = DockStyle.Left, .Width = 56, .SizeMode = PictureBoxSizeMode.CenterImage})
        Okno.Controls.Add(Przyciski)

        For Each P In {(Przycisk1_Tekst, Przycisk1_Ikona, Przycisk1_Wynik), (Przycisk2_Tekst, Przycisk2_Ikona, Przycisk2_Wynik), (Przycisk3_Tekst, Przycisk3_Ikona, DialogResult.Cancel)}
            If P.Item1 = "" AndAlso P.Item2 = _Button_Ikona._Brak Then Continue For
            Dim Wynik As DialogResult = If(P.Item3 < 0, DialogResult.None, P.Item3)
            Dim Przycisk As New Button With {.Text = If(P.Item1 = "", P.Item2.ToString.Split("_"c)(1), P.Item1), .AutoSize = True}
            AddHandler Przycisk.Click, Sub()
                                           Okno.DialogResult = Wynik
                                           Okno.Close()
                                       End Sub
            Przyciski.Controls.Add(Przycisk)
        Next

        If Zamknij_po_s > 0 Then
            Dim Zegar As New Timer With {.Interval = Zamknij_po_s * 1000, .Enabled = True}
            AddHandler Zegar.Tick, Sub() Okno.Close()
        End If

        If Czy_Modalny Then Return Okno.ShowDialog(Wlasciciel)
        Okno.Show(Wlasciciel)
        Return DialogResult.None
    End Function

End Module
