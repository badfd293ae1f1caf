' Sets JaltaRioTela_Acoplavel as the base of Tela_SAT_Teste_Fim_Fim, adding no members.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports JaltaRioControls

Public Class Tela_SAT_Teste_Fim_Fim
    Inherits JaltaRioTela_Acoplavel

End Class
