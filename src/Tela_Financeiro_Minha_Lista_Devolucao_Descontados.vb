Imports System.Windows
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRio_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Descontados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

End Class
