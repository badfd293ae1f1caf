' Code-behind for a settings panel placed inside a UC_Financeiro_Manutencao_Receber_Configuracao
' screen, which it finds lazily through the visual tree and caches. Two buttons open popups on
' mouse release, keeping one instance while it is open. Two search fields open a level-3
' chart-of-accounts lookup through the parent's Controladora_Configuracao, using the parent's root
' grid.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports System.ComponentModel
Imports System.Windows.Forms
Imports S9_Classes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Windows.Controls.Control

Public Class UC_Financeiro_Manutencao_Receber_Configuracao_Geral

    Private ReadOnly Property Tela_Pai As UC_Financeiro_Manutencao_Receber_Configuracao
        Get
            ' Cached in m_Tela_Pai after the first successful lookup; while no parent is found it
            ' stays Nothing and the lookup repeats on each access.
            If m_Tela_Pai Is Nothing Then m_Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of UC_Financeiro_Manutencao_Receber_Configuracao)(Me, Nothing)
            Return m_Tela_Pai
        End Get
    End Property
    Private m_Tela_Pai As UC_Financeiro_Manutencao_Receber_Configuracao

    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            ' Goes through Tela_Pai, so it is only usable once the panel sits inside the parent
            ' screen.
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property
    Private m_Ajuda_Varias_Contas As Ajuda_Plano_Contas_M_R
    Private Sub B_Ajuda_Varias_Contas_MouseUp(ByVal sender As System.Object, ByVal e As MouseButtonEventArgs) Handles B_Ajuda_Varias_Contas.MouseUp
        ' A new popup is built only when none exists yet or the last one reports FECHADO, so
        ' clicking while it is open does not stack a second one.
        If m_Ajuda_Varias_Contas Is Nothing OrElse m_Ajuda_Varias_Contas.Situacao = JaltaRioPopup_Situacao.FECHADO Then m_Ajuda_Varias_Contas = New Ajuda_Plano_Contas_M_R : m_Ajuda_Varias_Contas.Mostrar(Me, B_Ajuda_Varias_Contas, Nothing)
    End Sub

    'Adicionado nova característica em uma das contas da tela de Recebimento
    Private m_Ajuda_Calc_Juros_Autom As Ajuda_Calc_Juros_Autom
    Private Sub B_Ajuda_Calc_Juros_Autom_MouseUp(ByVal sender As System.Object, ByVal e As MouseButtonEventArgs) Handles B_Ajuda_Calc_Juros_Autom.MouseUp
        ' Same single-open rule as the other help button.
        If m_Ajuda_Calc_Juros_Autom Is Nothing OrElse m_Ajuda_Calc_Juros_Autom.Situacao = JaltaRioPopup_Situacao.FECHADO Then m_Ajuda_Calc_Juros_Autom = New Ajuda_Calc_Juros_Autom : m_Ajuda_Calc_Juros_Autom.Mostrar(Me, B_Ajuda_Calc_Juros_Autom, Nothing)
    End Sub

    Private Sub Plano_Contas_Varias_Contas_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Varias_Contas.Clicou_Lupa
        ' Hands the field and its current text to the parent's controller detail, which is
        ' resolved on every click.
        Me.Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_RecDesp.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Varias_Contas, Nothing, Busca_Varias_Contas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Varias_Contas, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Busca_Troco_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Troco.Clicou_Lupa
        ' Same lookup as the other search field, but through the Troco detail and bound to
        ' Busca_Troco.
        Me.Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_Troco.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Troco, Nothing, Busca_Troco.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness(), Busca_Troco, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

End Class
