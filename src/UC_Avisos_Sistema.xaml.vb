''' <summary>
''' Name and namespace must match the XAML x:Class, S9_Telas.UC_Avisos_Sistema.
''' </summary>
Public Class UC_Avisos_Sistema

End Class
