' Cheque and card page of the receivable configuration screen, where the magnifier on the fee
' search field opens a level-3 chart-of-accounts search through the parent screen's controller.
Imports System.Windows.Controls
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes

Public Class UC_Financeiro_Manutencao_Receber_Configuracao_Cheque_Cartao
    Private _Tela_Pai As UC_Financeiro_Manutencao_Receber_Configuracao

    ''' <summary>
    ''' The parent screen is found by walking up the visual tree on first use and then cached.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As UC_Financeiro_Manutencao_Receber_Configuracao
        Get
            ' A Nothing result is not cached, so the lookup runs again on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Financeiro_Manutencao_Receber_Configuracao)(Me, Nothing)
            End If

            Return Me._Tela_Pai
        End Get
    End Property

    Private Sub Busca_Taxa_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Taxa.Clicou_Lupa
        ' The search dialog is hosted on the parent's root grid and seeded with the text typed
        ' into Busca_Taxa. It works on the same detail object whose Valor_Salvar the parent
        ' requires before saving.
        Me.Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Taxa.Selecionar(Me.Tela_Pai.Grid_Raiz, Me.Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Me.Tela_Pai.B_Gravar, Nothing, Me.Busca_Taxa.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Me.Busca_Taxa, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
End Class
