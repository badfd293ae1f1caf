''' <summary>
''' Declares nothing beyond its base, so JaltaRioTela_Acoplavel supplies all its behaviour.
''' </summary>
Public Class Tela_Bridge_Parametros
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
