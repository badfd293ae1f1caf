''' <summary>
''' There is no Inherits here because the class generated from the markup supplies the JaltaRioPopup
''' base type.
''' </summary>
Public Class Ajuda_Codigo_Assinante

End Class
