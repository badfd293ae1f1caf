''' <summary>
''' Has no code of its own; everything is inherited from JaltaRioTela_Acoplavel.
''' </summary>
Public Class Tela_Bridge_Importar_Estoque
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
