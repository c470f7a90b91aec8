''' <summary>
''' The program's LOG files and the handling of caught errors.
''' </summary>
Public Module Module_LOG

    ''' <summary>
    ''' The setting that names the folder of the LOG files.
    ''' </summary>
    Friend Const LOG_Parametr As String = "Ścieżka do plików LOG"

    Public _Bledy_Do_Statusu As Boolean = False
    Public _Bledy_Do_Komunikatu As Boolean = False

    ''' <summary>
    ''' Appends a dated line to Plik ("" = &lt;program&gt;_yyyyMMdd.log) in the folder that the
    ''' setting Parametr_Sciezki names, or in the program's folder when it is empty.
    ''' </summary>
    Public Sub LOG_Zapisz_do_LOGu(ByVal Tekst As String, ByVal Plik As String, ByVal Parametr_Sciezki As String)
        If Plik = "" Then Plik = Nazwa_Programu() & "_" & Now.ToString("yyyyMMdd") & ".log"
        Dim Folder As String = Rejestr_Odczytaj(Parametr_Sciezki, False).ToString.Trim
        If Folder = "" Then Folder = Application.StartupPath
        IO.File.AppendAllText(IO.Path.Combine(Folder, Plik), Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Tekst & vbCrLf)
    End Sub

    ''' <summary>
    ''' Always to the LOG; to the status window when _Bledy_Do_Statusu, and in a message when
    ''' _Bledy_Do_Komunikatu.
    ''' </summary>
    Public Sub _Bledy_Obsluga_Komunikatow_Catch(ByVal Opis As String, ByVal ex As Exception)
        LOG_Zapisz_do_LOGu(Opis & " " & ex.Message, "", LOG_Parametr)
        If _Bledy_Do_Statusu Then Form_Status_Dodaj_Opis(Opis & " " & ex.Message)
        If _Bledy_Do_Komunikatu Then
            JK_Komunikat(_Tlo._White, _Ikona._PZM_Error_32x32, "Błąd!", Opis & " " & ex.Message, "", _Button_Ikona._Zamknij_16x16,
                         "", _Button_Ikona._Brak, True, -1, DialogResult.OK, -1, "", _Button_Ikona._Brak, Nothing)
        End If
    End Sub

End Module
