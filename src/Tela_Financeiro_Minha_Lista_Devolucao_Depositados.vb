Imports System.Windows
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Classe_Dados.Util
Imports JaltaRio_Funcoes

Partial Public Class Tela_Financeiro_Minha_Lista_Devolucao_Depositados
    Inherits Tela_Financeiro_Minha_Lista_Devolucao

End Class
