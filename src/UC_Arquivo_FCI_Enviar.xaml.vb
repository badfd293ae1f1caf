Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
''' <summary>
''' Dockable screen on the FCI file sending path, based on JaltaRioTela_Acoplavel.
''' </summary>
Partial Public Class AttachableScreen
    Inherits JaltaRioTela_Acoplavel

End Class
