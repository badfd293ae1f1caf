Imports System.Windows
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes

Partial Public Class Tela_SAT_Configuracao_Rede
    Inherits JaltaRioTela_Acoplavel


End Class

Partial Public Class Tela_SAT_Configuracoes
    Inherits JaltaRioTela_Acoplavel

End Class
