' Connects the lookup-button clicks of two search fields to selection calls on the enclosing
' Tela_Saidas_Configuracoes screen. Tela_Pai finds that screen by walking up the visual tree. Each
' handler reads the screen's Configuracao, Tela_Raiz and Tela_Em_Si through Tela_Pai.
Imports S9_Classe_Dados
Imports System.Data.Entity
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

Public Class UC_Saidas_Configuracoes_ProdServ_Trocas

    Public ReadOnly Property Tela_Pai As Tela_Saidas_Configuracoes
        Get
            ' Evaluated afresh on every read, since the result is not cached.
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Saidas_Configuracoes)(Me, Nothing)
        End Get
    End Property
    Private Sub Operacao_Entrada_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Operacao_Entrada_Busca.Clicou_Lupa
        ' The clicked search control is passed as both the fourth and the fourteenth argument. The
        ' rest matches the handler below except for the Configuracao detail and the title.
        Tela_Pai.Configuracao.Detalhe_Operacao_Entrada_Troca_Simplificada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Operações de Entrada - Busca", Operacao_Entrada_Busca, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Operacao_Entrada_Busca, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
    Private Sub Plano_Contas_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Plano_Contas_Busca.Clicou_Lupa
        ' Mirrors the entry-operation handler but uses the level-3 chart-of-accounts detail.
        Tela_Pai.Configuracao.Detalhe_Plano_Conta_Troca_Simplificada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Plano_Contas_Busca, Nothing, "", Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Plano_Contas_Busca, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub
End Class
