' Code-behind for a settings panel that sits inside a
' UC_Financeiro_Manutencao_Contas_Pagar_Configuracao screen. Two help buttons each open a popup
' anchored to themselves. The search box opens a level-3 chart-of-accounts selector through the
' parent screen's Controlador_Configuracao, drawn over the parent's Grid_Raiz. Both the controller
' and the grid come from the parent, which is found by walking up the visual tree, so the search
' only works once this control is placed inside that parent.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class UC_Financeiro_Manutencao_Contas_Pagar_Configuracao_Geral
    Private ReadOnly Property Tela_Pai As UC_Financeiro_Manutencao_Contas_Pagar_Configuracao
        Get
            Static raiz As UC_Financeiro_Manutencao_Contas_Pagar_Configuracao
            ' The parent is looked up on first use and cached in a Static shared by all later
            ' accesses, and a Nothing result is retried on the next access.
            If raiz Is Nothing Then raiz = Arvore_Visual.Localiza_Visual_Parent(Of UC_Financeiro_Manutencao_Contas_Pagar_Configuracao)(Me, Nothing)
            Return raiz
        End Get
    End Property

    Private ReadOnly Property Tela_Raiz_Pai As Grid
        Get
            Return Tela_Pai.Grid_Raiz
        End Get
    End Property

    Private Sub B_Ajuda_Varias_Contas_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Varias_Contas.MouseUp
        Static pop_up_ajuda_Plano As Ajuda_Plano_Contas_C_P
        ' The Static keeps one popup per handler, and a new one is created only when none exists
        ' yet or its Situacao is 1, so otherwise a click does nothing.
        If pop_up_ajuda_Plano Is Nothing OrElse pop_up_ajuda_Plano.Situacao = 1 Then
            pop_up_ajuda_Plano = New Ajuda_Plano_Contas_C_P
            pop_up_ajuda_Plano.Mostrar(Me, B_Ajuda_Varias_Contas, Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Calc_Juros_Autom_MouseUp(sender As Object, e As Input.MouseButtonEventArgs) Handles B_Ajuda_Calc_Juros_Autom.MouseUp
        Static pop_up_ajuda_Juro As Ajuda_Calcular_Juros_C_P
        If pop_up_ajuda_Juro Is Nothing OrElse pop_up_ajuda_Juro.Situacao = 1 Then
            pop_up_ajuda_Juro = New Ajuda_Calcular_Juros_C_P
            pop_up_ajuda_Juro.Mostrar(Me, B_Ajuda_Calc_Juros_Autom, Nothing)
        End If
    End Sub

    Private Sub Busca_Credito_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Busca_Varias_Contas.Clicou_Lupa
        Dim position As Thickness

        ' The search box's current text is passed along with the box itself, so the selector can
        ' start from what the user already typed.
        Tela_Pai.Controlador_Configuracao.Detalhe_Plano_Contas3_RecDesp.Selecionar(Tela_Raiz_Pai, Tela_Pai.Tela_Em_Si, "Planos de Contas Nível 3 - Busca", Busca_Varias_Contas, Nothing,
                                                                 Busca_Varias_Contas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, position, Busca_Varias_Contas, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                                 Nothing, 0, True, True, True, "")

    End Sub
End Class
