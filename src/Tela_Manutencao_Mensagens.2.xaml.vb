Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados

''' <summary>
''' Screen built on JaltaRioTela_Acoplavel rather than a plain UserControl.
''' </summary>
Public Class Tela_Manutencao_Mensagens
    Inherits JaltaRioTela_Acoplavel
End Class
