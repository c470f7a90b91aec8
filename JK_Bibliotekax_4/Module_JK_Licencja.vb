''' <summary>
''' The licence state of the program. No key, file or setting clears the demo flag; in demo the
''' generator writes nothing to Optima.
''' </summary>
Public Module Module_JK_Licencja
    Public _Czy_Wersja_Demo As Boolean = True
End Module
