' Declares JaltaRioTela_Acoplavel as the base of Tela_SAT_Trocar_Codigo_Ativacao, with no members
' here.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports JaltaRioControls

Public Class Tela_SAT_Trocar_Codigo_Ativacao
    Inherits JaltaRioTela_Acoplavel

End Class
