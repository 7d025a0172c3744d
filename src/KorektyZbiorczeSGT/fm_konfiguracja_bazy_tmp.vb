''' <summary>
''' Declares an empty public class that holds no state and defines no behavior.
''' </summary>
Public Class fm_konfiguracja_bazy_tmp

End Class
