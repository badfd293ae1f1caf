Imports JaltaRioControls
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
''' <summary>
''' Dockable screen based on JaltaRioTela_Acoplavel that declares no members of its own.
''' </summary>
Public Class DockedScreen2
    Inherits JaltaRioTela_Acoplavel

End Class
