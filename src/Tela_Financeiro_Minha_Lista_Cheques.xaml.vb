' Declares the cheque custody list screen on the shared Tela_Financeiro_Minha_Lista_Manutencao
' base.
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


Public Class Tela_Financeiro_Minha_Lista_Custodia_Cheques
    Inherits Tela_Financeiro_Minha_Lista_Manutencao
End Class
