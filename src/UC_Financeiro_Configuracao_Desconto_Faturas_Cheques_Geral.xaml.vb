' Code-behind for a Financeiro configuration panel that connects three interactions to the parent
' screen that contains it. The parent is found by walking up the visual tree and is then cached.
' Its root grid and configuration controller host and drive each lookup. Mouse-up on the help
' button opens a remaining-value help popup. The magnifier in each of the two search fields opens
' a level-3 chart-of-accounts selection tied to that same field.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes.Recurso
Imports S9_Utilitarios_Dados.Datas
Imports S9_Utilitarios_Dados.Formatacao_Dados
Imports S9_Utilitarios_Interface.Formatacao_Controles
Imports S9_Nucleo.Ferramentas
Imports S9_Ambiente.Inclusoes

Public Class UC_Financeiro_Configuracao_Desconto_Faturas_Cheques_Geral

#Region "Variaveis"
    Private _Tela_Pai As UC_Financeiro_Configuracao_Desconto_Faturas_Cheques
    Private B_Ajuda_Valor_Restante_D_F_C As Ajuda_Valor_Restante_D_F_C

    ''' <summary>
    ''' The visual-tree search runs only while the cache is Nothing, so a lookup made before the
    ''' control sits inside its parent returns Nothing and is retried on the next access.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As UC_Financeiro_Configuracao_Desconto_Faturas_Cheques
        Get
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_Financeiro_Configuracao_Desconto_Faturas_Cheques)(Me, Nothing)
            End If
            Return _Tela_Pai
        End Get
    End Property

    ''' <summary>
    ''' Requires Tela_Pai to have been found, since it is dereferenced directly.
    ''' </summary>
    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property
#End Region

#Region "Eventos"
    Private Sub B_Ajuda_Valor_Restante_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Valor_Restante.MouseUp
        ' A new popup is created only when none exists yet or the previous one is closed, so
        ' repeated clicks while it is open do not stack popups.
        If B_Ajuda_Valor_Restante_D_F_C Is Nothing OrElse B_Ajuda_Valor_Restante_D_F_C.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            B_Ajuda_Valor_Restante_D_F_C = New Ajuda_Valor_Restante_D_F_C
            B_Ajuda_Valor_Restante_D_F_C.Mostrar(Me, B_Ajuda_Valor_Restante)
        End If
    End Sub

    Private Sub Busca_Cheques_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Cheques.Clicou_Lupa
        ' Busca_Cheques is passed both as the source and as the target control, and its current
        ' text seeds the search.
        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Cheque.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                Busca_Cheques, Nothing, Busca_Cheques.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Cheques,
                False, False, Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Faturas_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Faturas.Clicou_Lupa
        ' Mirrors the cheque lookup, but through the
        ' Detalhe_Plano_Contas3_Recebimento_Parcelamento selector and the Busca_Faturas field.
        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Parcelamento.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca",
                Busca_Faturas, Nothing, Busca_Faturas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Faturas,
                False, False, Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Funções"

#End Region

End Class
