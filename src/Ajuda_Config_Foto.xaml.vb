''' <summary>
''' Help popup class opened by the configuration screen's photo help button; it declares no members
''' here.
''' </summary>
Public Class Ajuda_Config_Foto

End Class
