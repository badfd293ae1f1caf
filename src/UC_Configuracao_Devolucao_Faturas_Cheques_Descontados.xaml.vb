' Child panel that finds its enclosing
' UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados in the visual tree and uses
' that screen's Controlador_Configuracao to open level-3 chart-of-accounts searches for its two
' lookup fields. The parent is looked up on first use and then cached, so the handlers expect the
' panel to already sit inside that screen. A help button opens one popup at a time.
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Ambiente
Imports S9_Recursos
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports JaltaRio_Funcoes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports GrapeCity.ActiveReports
Imports S9_Utilitarios_Dados

Public Class UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados_Geral

#Region "Variáveis Globais (Afirmações) [START]"

    ''' <summary>
    '''     Variável global que representa a tela que está a frente deste Tela Filha, ou seja, esta tela é filha daquela.
    ''' </summary>
    Private ReadOnly Property Tela_Pai As UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados
        Get
            ' The Static local keeps one cached parent per panel instance; if the lookup returns
            ' Nothing, it is tried again on the next access.
            Static tela As UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados
            If tela Is Nothing Then
                tela = Arvore_Visual.Localiza_Visual_Parent(Of UC_Financeiro_Configuracao_Devolucao_Faturas_Cheques_Descontados)(Me, Nothing)
            End If
            Return tela
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            ' This fails when the parent was not found, so it must only be read once the panel is
            ' inside the parent screen.
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property

#End Region

#Region "Variáveis Globais (Popups) [START]"

    ''' <summary>
    '''     Objeto popup que apresentará a ajuda relacionada
    ''' </summary>
    Private aj As Ajuda_Plano_Contas_D_F_C_D

#End Region

#Region "Procedimentos de Clique - Ajudas [START]"

    Private Sub B_Ajuda_Plano_Contas_Padrao_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Plano_Contas_Padrao.MouseUp
        ' A new popup is created only when none exists or the last one was closed, so repeated
        ' clicks do not stack popups.
        If aj Is Nothing OrElse aj.Situacao = JaltaRioPopup_Situacao.Fechado Then
            aj = New Ajuda_Plano_Contas_D_F_C_D
            aj.Mostrar(Me, B_Ajuda_Plano_Contas_Padrao, Nothing)
        End If
    End Sub

#End Region

    Private Sub Busca_Cheques_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Cheques.Clicou_Lupa
        ' The search opens over the parent's root grid, starting from the field's current text.
        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Cheque.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Cheques, Nothing, Busca_Cheques.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Cheques, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
        Busca_Cheques.Reseta_7_Segundos()
    End Sub

    Private Sub Busca_Faturas_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Faturas.Clicou_Lupa
        ' This is the same flow as the cheque search, but through the Parcelamento detail.
        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Recebimento_Parcelamento.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Faturas, Nothing, Busca_Faturas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Busca_Faturas, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
        Busca_Faturas.Reseta_7_Segundos()
    End Sub
End Class
