''' <summary>
''' A timer with a Start/Stop button, an interval in seconds and the countdown. It raises
''' WykonajAkcje when the countdown ends. It starts stopped.
''' </summary>
Public Class JK_Automat
    Inherits UserControl

    Public Event WykonajAkcje()

    Private WithEvents Zegar As New Timer With {.Interval = 1000}
    Private WithEvents Przycisk As New Button With {.Text = "Start", .Location = New Point(6, 8), .Size = New Size(80, 30)}
    Private Interwal As New NumericUpDown With {.Minimum = 1, .Maximum = 86400, .Value = 60, .Location = New Point(96, 13), .Width = 70}
    Private Opis As New Label With {.Text = "automat zatrzymany", .Location = New Point(6, 48), .AutoSize = True, .BackColor = Color.Transparent}
    Private Pozostalo As Integer

    Public Sub New()
        Controls.AddRange({Przycisk, Interwal, New Label With {.Text = "s", .Location = New Point(170, 16), .AutoSize = True, .BackColor = Color.Transparent}, Opis})
    End Sub

    ''' <summary>
    ''' Starts the countdown again from the interval.
    ''' </summary>
    Public Sub Timer_Start()
        Pozostalo = CInt(Interwal.Value)
        Opis.Text = "następny import za " & Pozostalo & " s"
        Przycisk.Text = "Stop"
        Zegar.Start()
    End Sub

    Public Sub Timer_Stop(ByVal Tekst As String)
        Zegar.Stop()
        Przycisk.Text = "Start"
        Opis.Text = Tekst
    End Sub

    Private Sub Przycisk_Click(sender As Object, e As EventArgs) Handles Przycisk.Click
        If Zegar.Enabled Then Timer_Stop("automat zatrzymany") Else Timer_Start()
    End Sub

    ''' <summary>
    ''' The timer goes with the control, so a closed window runs no more imports.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Zegar.Dispose()
        MyBase.Dispose(disposing)
    End Sub

    Private Sub Zegar_Tick(sender As Object, e As EventArgs) Handles Zegar.Tick
        Pozostalo -= 1
        Opis.Text = "następny import za " & Pozostalo & " s"
        If Pozostalo <= 0 Then
            Pozostalo = CInt(Interwal.Value)
            RaiseEvent WykonajAkcje()
        End If
    End Sub

End Class
