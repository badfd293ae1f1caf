' A user control whose search box, when its lookup icon is clicked, opens a chart-of-accounts
' search for the change account held by the enclosing configuration screen. That enclosing screen
' is located through the visual tree and cached.
Imports System.Windows

Public Class UC_Saidas_Configuracoes_Recebimento_Troco
    Private _Tela_Pai As Tela_Saidas_Configuracoes
    Public ReadOnly Property Tela_Pai As Tela_Saidas_Configuracoes
        Get
            ' The lookup runs only while the cache is empty, so a search that yields Nothing is
            ' repeated on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing)
            End If

            Return _Tela_Pai

        End Get
    End Property

    Private Sub Plano_Contas_Troco_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano_Contas_Troco_Busca.Clicou_Lupa

        ' Passes the box's current text and the box itself to the parent configuration's
        ' change-account selector, with a Thickness of 200 on the left and right and 70 on the top
        ' and bottom.
        Tela_Pai.Configuracao.Detalhe_Plano_Conta_Troco.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                                                                              Nao_Permitir_Troco, Nothing, Plano_Contas_Troco_Busca.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(200, 70, 200, 70), Plano_Contas_Troco_Busca,
                                                                              False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")

    End Sub

End Class
