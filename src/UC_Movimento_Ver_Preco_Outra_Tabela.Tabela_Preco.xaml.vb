' Reacts to Nova_Tabela_Preco: when it is Nothing, the summed final price and installment count
' are zeroed and nothing else runs; otherwise a wait overlay is shown and Busca_Tabela is awaited.
Imports System.Windows.Controls
Imports System.ComponentModel
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Excecao.Excecoes
Imports S9_Screen
Imports JaltaRioControls

Partial Public Class UC_Movimento_Ver_Preco_Outra_Tabela
    Inherits UserControl

    Public Async Sub Troca_Tabela_Preco()

        If Nova_Tabela_Preco Is Nothing Then
            Preco_Final_Somado_Nova_Tabela = 0
            _Quantidade_Parcelas_Nova_Tabela = 0
            Exit Sub
        End If

        ' The overlay is created once and reused on later calls.
        If _Espera Is Nothing Then _Espera = New Espera_Circular

        Modulo_Animacoes.Exibir_Tela(_Espera, Tela_Raiz, Tela_Em_Si)

        Await Busca_Tabela()

    End Sub

End Class
