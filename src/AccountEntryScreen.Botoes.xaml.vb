' Handles buttons and dialog callbacks for AccountEntryScreen. Most click handlers pass straight
' through to parameterless methods. A confirmed delete records the row's details, removes the row,
' writes two log entries, starts a new row and drops the selected search result. A confirmed
' unlock calls Desefetivar. MenuSelectionHandler keeps the targets a menu dialog needs so they can
' be used when that dialog closes.
Imports System.Windows
Imports S9_Classe_Dados
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Util
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Classe_Dados.Util.Log
Imports S9_Ambiente.Enumerador

Partial Public Class AccountEntryScreen
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The parameter is typed Object, so Tipo_Conta_Grupo is resolved by late binding at run time;
    ''' an object without that member throws here.
    ''' </summary>
    Private Shared Function HasDefaultAccountGroup(i As Object) As Boolean
        Return i.Tipo_Conta_Grupo = JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Financeiro.Tipos_De_Conta_Grupo.Padrao)
    End Function

    Private Sub ResetDirtyCheck()
        _Tela_Corrigir.Reiniciar_DChequer()
    End Sub

    Private Sub OnDeleteConfirmed(Dialogo As S9_Funcoes.Dialogo, ev As S9_Funcoes.Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        Try
            ' Both log texts are built before Apagar_Linha and Nova_Linha run, so they read the
            ' row's values as they were before those calls.
            Dim Texto_Log_Apagar = Controlador.Linha.Ordem & " - " & Controlador.Linha.Descricao
            ' With Valor_Base 1234.5 the "###,###,##0.00" pattern gives "1,234.50" (separators
            ' follow the current culture), and 0.5 gives "0.50". Contas_Tipos selects the
            ' "Fornecedor" label; any other screen value selects "Cliente".
            Dim Texto_Banco As String = "Apagou a conta. Filial: " & Controlador.Detalhe_Filial.Valor_Chave & _
                             ". Descrição: " & Controlador.Linha.Descricao & _
                             If(_Tela_Enum = Tela_Origem_Logs.Contas_Tipos, ". Fornecedor: ", ". Cliente: ") & _
                             Controlador.Detalhe_Cli_For.Valor_Chave & ". Valor: " & Format(Controlador.Linha.Valor_Base, "###,###,##0.00") & ". Ordem: " & Controlador.Linha.Ordem
            Controlador.Apagar_Linha()
            ' Contas_Tipos is logged under the Contas_Receber screen, and every other value under
            ' Contas_Pagar.
            Log.Escrever(Modulo.Financeiro, If(_Tela_Enum = Tela_Origem_Logs.Contas_Tipos, S9_Classe_Dados.Util.Log.[Enum].Telas.Contas_Receber, S9_Classe_Dados.Util.Log.[Enum].Telas.Contas_Pagar), Acao_INTERMEDIARIO.Apagar, Texto_Banco)
            Grava_Log("Apagou registro: " & Texto_Log_Apagar, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Apagado)
            Controlador.Nova_Linha()
            ' With no grid selection the search list is left unchanged.
            If DataGrid_Resultados.SelectedItem IsNot Nothing Then
                Controlador_Busca.Lista.Remove(DataGrid_Resultados.SelectedItem)
            End If
        Catch ex As Exception
            ' A failure at any step shows its message in a dialog instead of propagating, and
            ' steps already done are not reversed here.
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", S9_Funcoes.Tamanhos_Dialogo_Modal.Normal, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try
    End Sub

    Private Sub OnUnlockConfirmed(Dialogo1 As S9_Funcoes.Dialogo, ev1 As S9_Funcoes.Dialogo_Concluido_EventArgs)
        ' Any selected button other than exactly "Não" goes ahead with the unlock.
        If Dialogo1.Botao_Selecionado = "Não" Then Exit Sub
        Desefetivar()

    End Sub

    Private Sub FocusNewButton2()
        B_Novo.Focus()
    End Sub

    Private Sub ShowBlockedCardAlert()
        Mostrar_Mensagem_Cartao_Bloqueado()
    End Sub

    Private Sub FocusChecksButton()
        B_Cheques.Focus()
    End Sub

    Private Sub OnNewClick(sender As Object, e As RoutedEventArgs) Handles B_Novo.Click
        B_Novo_Click()
    End Sub

    Private Sub OnSearchClick(sender As Object, e As RoutedEventArgs) Handles B_Buscar.Click
        B_Buscar_Click()
    End Sub

    Private Sub OnBackClick(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click
        B_Voltar_Click()
    End Sub

    Private Sub OnPaymentForwardClick(sender As Object, e As RoutedEventArgs)
        Forma_Pagamento_Repassado_Clicado()
    End Sub

    ''' <summary>
    ''' All three fields must be set before OnMenuDialogCompleted is attached, because the callback
    ''' dereferences Owner and passes the other two fields on, whichever button closed the dialog.
    ''' </summary>
    Friend Class MenuSelectionHandler

        Public TargetControl As System.Windows.Controls.Control
        Public HostUserControl As System.Windows.Controls.UserControl
        Public Owner As AccountEntryScreen

        Public Sub OnMenuDialogCompleted(d As S9_Funcoes.Dialogo, args As S9_Funcoes.Dialogo_Concluido_EventArgs)
            Owner.Slider_Menu.Seleciona_UserControl(Of System.Windows.Controls.UserControl)(HostUserControl, TargetControl)
        End Sub

    End Class

End Class
