' Handles focus moves and closing the search panel for the account entry screen, and adjusts the
' results grid after a search. After a search, UpdateResultsAndColumns hides the search panel. It
' then focuses either the branch field or the New button, depending on whether any results came
' back. It then shows or collapses account-type-specific columns based on the groups present in
' Controlador_Busca.Lista. The other helpers each move keyboard focus to one control, sometimes
' after hiding a panel.
Imports System.Data.Linq
Imports System.Runtime.CompilerServices
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados.JaltaRio_DB
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.Ex_Boolean
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Classe_9
Imports S9_Ambiente.Configuracao
Imports S9_Ambiente.Controle_de_Acesso
Imports S9_Ambiente.Controle_de_Campos
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados.JaltaRio_DB
Imports S9_Classe_Dados.S9Ext
Imports S9_Classes
Imports S9_Classes.Classe_Financeiro_Contas_v2
Imports S9_Classes.Classe_Financeiro_Contas_v2.Classe_Financeiro_Contas_v2_Dados
Imports S9_Utilitarios_Dados.Ferramentas_SQL
Imports S9_Classe_Dados.S9DbContext
Imports S9_Classe_Dados.JaltaRio_DB.Enumerador
Imports S9_Utilitarios_Dados.Transacoes_S9
Imports S9_Funcoes.Funcoes_Leitura_Ex
Imports S9_Classe_Dados.JaltaRio_DB.Cheque_Utilitarios
Partial Public Class AccountEntryScreen
    Inherits JaltaRioTela_Acoplavel

#Region "Menu"

    Private Sub FocusNextInConfiguration()
        ' Moves focus to the next element in traversal order, starting from the configuration
        ' panel.
        _Tela_Configuracao.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub


    Private Sub FocusPrevistasCloseButton()
        _UC_Contas_Previstas.B_Fechar.Focus()
    End Sub

    Private Sub ScheduleSearchHide()
        ' BeginInvoke queues the hide on the dispatcher, so it runs after the current handler
        ' returns; the lambda passed to Ocultar_Tela returns focus to the search button.
        Dispatcher.BeginInvoke(New UiCallback(Sub() _
                                   _Tela_Busca.Ocultar_Tela(Sub() _
                                                                B_Buscar.Focus())))
    End Sub

    Private Sub FocusSearchBranch()
        _Tela_Busca.Filial_Busca.Focus()
    End Sub

    Private Sub UpdateResultsAndColumns()
        ' With results, the selection is cleared so no row starts selected, and focus goes to the
        ' branch field; with none, focus goes to the New button.
        If Controlador_Busca.Lista.Count > 0 Then
            DataGrid_Resultados.SelectedIndex = -1
            _Tela_Busca.Ocultar_Tela(Sub()
                                         FocusBranchAfterSearch()
                                     End Sub)
        Else
            _Tela_Busca.Ocultar_Tela(Sub()
                                         FocusNewButton()
                                     End Sub)
        End If

        ' When the receivable/payable type is Indefinido, the panel is still hidden and focus
        ' still moved, but column visibility keeps its previous state.
        If Controlador.Tipo_RecPag = Pagar_Receber.Indefinido Then Return

        Dim eCheques, eCartoes As Boolean
        ' Each flag is true when at least one result carries that group code; items are handled as
        ' Object, so Tipo_Conta_Grupo is resolved by late binding at run time.
        Dim EDescontos As Boolean = Controlador_Busca.Lista.Cast(Of Object).Where(Function(i) i.Tipo_Conta_Grupo = Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Desconto_Em_Cheque)).Count > 0
        eCartoes = Controlador_Busca.Lista.Cast(Of Object).Where(Function(i) i.Tipo_Conta_Grupo = Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Conta_Administradora)).Count > 0
        eCheques = Controlador_Busca.Lista.Cast(Of Object).Where(Function(i) i.Tipo_Conta_Grupo = Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Cheque_Proprio_Terceiro)).Count > 0
        ' Fine and interest show for any of the three groups. Protest fee, fee and custody columns
        ' need discounts or cheques; cheque, card and discount-only columns need their own group.
        ' Example: one cheque row plus one card row shows fine, interest, cheque and card columns,
        ' but collapses Carne and Nosso_Numero.
        Coluna_Multa.Visibility = If(EDescontos OrElse eCheques OrElse eCartoes, Visibility.Visible, Visibility.Collapsed)
        Coluna_Juro.Visibility = If(EDescontos OrElse eCheques OrElse eCartoes, Visibility.Visible, Visibility.Collapsed)
        Coluna_Taxa_Protesto.Visibility = If(EDescontos Or eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Numero_Cheque.Visibility = If(eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Banco_Cheque.Visibility = If(eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Agencia_Cheque.Visibility = If(eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Praca_Cheque.Visibility = If(eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Terceiro_Cheque.Visibility = If(eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Numero_Cartao.Visibility = If(eCartoes, Visibility.Visible, Visibility.Collapsed)
        Coluna_Administradora.Visibility = If(eCartoes, Visibility.Visible, Visibility.Collapsed)
        Coluna_Bandeira.Visibility = If(eCartoes, Visibility.Visible, Visibility.Collapsed)
        Coluna_Lote.Visibility = If(eCartoes, Visibility.Visible, Visibility.Collapsed)
        Coluna_Carne.Visibility = If(EDescontos, Visibility.Visible, Visibility.Collapsed)
        Coluna_Nosso_Numero.Visibility = If(EDescontos, Visibility.Visible, Visibility.Collapsed)
        Coluna_Taxa.Visibility = If(EDescontos Or eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Conta_Custodia_Desconto.Visibility = If(EDescontos Or eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Fornecedor_Custodia_Desconto.Visibility = If(EDescontos Or eCheques, Visibility.Visible, Visibility.Collapsed)
        Coluna_Ajuste.Visibility = If(eCartoes, Visibility.Visible, Visibility.Collapsed)
    End Sub

    Private Sub FocusBranchAfterSearch()
        ' Turns the search toggle on only when it is not already checked, so an already checked
        ' toggle is not set again.
        If Not ToggleButton_Busca.IsChecked Then ToggleButton_Busca.IsChecked = True
        UC_Geral.Filial.Focus()
    End Sub

    Private Sub FocusNewButton()
        B_Novo.Focus()
    End Sub

#End Region


End Class
