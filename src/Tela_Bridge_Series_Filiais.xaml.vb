''' <summary>
''' Gets all of its behavior from JaltaRioTela_Acoplavel and adds no members.
''' </summary>
Public Class Tela_Bridge_Series_Filiais
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

End Class
