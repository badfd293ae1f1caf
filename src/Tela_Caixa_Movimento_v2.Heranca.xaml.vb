' Declares Tela_Caixa_Movimento_v2 on JaltaRioTela_Acoplavel and UC_Caixa_Movimento_Inicio_v2 as a
' plain UserControl.
Imports System.Windows.Controls
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Public Class Tela_Caixa_Movimento_v2
    Inherits JaltaRioTela_Acoplavel
End Class
Public Class UC_Caixa_Movimento_Inicio_v2
    Inherits UserControl
End Class
