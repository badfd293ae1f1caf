' Opens the boleto printing panel as a modal view.
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Partial Public Class UC_Financeiro_Impressao_Boleto
    Inherits UserControl

    ''' <summary>
    ''' Creates a new panel bound to the given context and returns the Boolean that its Exibir call
    ''' resolves with.
    ''' </summary>
    Public Shared Async Function Exibir_Boleto(Contexto As Object, Tela_Em_Si As Grid, Tela_Raiz As Grid) As Task(Of Boolean)
        Dim Tela As New UC_Financeiro_Impressao_Boleto
        Tela.DataContext = Contexto
        Return Await Tela.Exibir(Tela_Raiz, Tela_Em_Si)
    End Function
End Class
