''' <summary>
''' Code-behind for the help view opened from the general settings control, adding no logic here.
''' </summary>
Public Class Ajuda_Caract_Campos_Detalhes

End Class
