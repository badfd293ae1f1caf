' Declares this list screen on the shared Tela_Financeiro_Minha_Lista_Manutencao base.
Imports S9_Classe_Dados
Imports S9_Funcoes
Public Class Tela_Financeiro_Minha_Lista_Desconto_Cheques_Duplicatas
    Inherits Tela_Financeiro_Minha_Lista_Manutencao
End Class
