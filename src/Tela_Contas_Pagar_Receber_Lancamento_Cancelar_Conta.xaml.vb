' Provides a sub-screen where a parent AccountEntryScreen's account is cancelled with a reason. A
' dirty checker watching Grid_Conteudo_Cancelar enables Save only after a change. F2 acts as Save
' and Escape as Cancel. Save calls the parent controller's Cancelar_Conta, logs the cancellation,
' hides the screen and focuses B_Novo. Cancel clears the reason and focuses B_Buscar. Tela_Pai
' must be assigned before any of these run.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados.Util.Log
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports S9_Ambiente.Enumerador

Public Class Tela_Contas_Pagar_Receber_Lancamento_Cancelar_Conta

    Public Tela_Pai As AccountEntryScreen

    Private WithEvents _DChecker As New S9_DirtyChecker.DirtyChecker

#Region " Eventos de Componentes "

    Private Sub Tela_Contas_Receber_Busca_Configuracoes_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled first and released in Case Else, so F2 and Escape are consumed
        ' even when their button is disabled.
        e.Handled = True
        Select Case e.Key
            Case Key.F2
                If B_Gravar_Cancelar_Conta.IsEnabled = True Then B_Gravar_Cancelar_Conta_Click()
            Case Key.Escape
                If B_Cancelar_Cancelar_Conta.IsEnabled = True Then B_Cancelar_Cancelar_Conta_Click()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub B_Cancelar_Cancelar_Conta_Click() Handles B_Cancelar_Cancelar_Conta.Click

        ' The reason is cleared on the parent's row so an abandoned cancellation leaves no text on
        ' it.
        Tela_Pai.Controlador.Linha.Motivo_Cancelamento = ""

        Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Buscar.Focus(), False, Nothing)

    End Sub

    Private Sub B_Gravar_Cancelar_Conta_Click() Handles B_Gravar_Cancelar_Conta.Click

        Try

            ' Moving focus to the button makes the edited input lose focus, which in WPF pushes
            ' LostFocus-updated bindings to their source before Cancelar_Conta reads them.
            B_Gravar_Cancelar_Conta.Focus()

            Tela_Pai.Controlador.Cancelar_Conta()

            'Log
            Dim Log As String = "Cancelou a conta. Filial: " & Tela_Pai.Controlador.Detalhe_Filial.Valor_Chave & _
                      ". Descrição: " & Tela_Pai.Controlador.Linha.Descricao & _
                      If(Tela_Pai.Tela_Enum = Tela_Origem_Logs.Contas_Tipos, ". Fornecedor: ", ". Cliente: ") & _
                      Tela_Pai.Controlador.Detalhe_Cli_For.Valor_Chave & ". Valor: " & Tela_Pai.Controlador.Linha.Valor_Base
            ' The value is written unformatted here, unlike the deletion log. The same screen
            ' mapping is used: Contas_Tipos is logged as Contas_Receber, anything else as
            ' Contas_Pagar.
            Escrever(Modulo.Financeiro, If(Tela_Pai.Tela_Enum = Tela_Origem_Logs.Contas_Tipos, S9_Classe_Dados.Util.Log.[Enum].Telas.Contas_Receber, S9_Classe_Dados.Util.Log.[Enum].Telas.Contas_Pagar), Acao_INTERMEDIARIO.Apagar, Log)

            Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Novo.Focus(), False, Nothing)

        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' Only a blank "Motivo" is reported: the field is marked with the message and a dialog
            ' is shown. Other field names produce no message.
            If ex.Nome_Campo = "Motivo" Then
                Motivo_Canc.Mensagem_Erro = ex.Message
                Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, Motivo_Canc, Nothing, "", TextAlignment.Center, False, True, False)
            End If

        Catch ex As Exception

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Normal, Nothing, B_Gravar_Cancelar_Conta, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

#End Region

    Private Sub _DChecker_DirtyChanged(sender As Object, e As S9_DirtyChecker.DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Save is enabled only while the checker reports unsaved changes.
        B_Gravar_Cancelar_Conta.IsEnabled = e.Dirty

    End Sub

    ''' <summary>
    ''' WPF can raise Loaded more than once for the same element, so this flag makes the checker get
    ''' its container and start only on the first load.
    ''' </summary>
    Dim Iniciado As Boolean

    Private Sub Tela_Contas_Receber_Lancamento_Cancelar_Conta_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Focus moves to the reason field on every load, not just the first.
        Motivo_Canc.Focus()

        If Iniciado = False Then

            Iniciado = True
            _DChecker.Container = Grid_Conteudo_Cancelar
            _DChecker.Start()
        End If

    End Sub

End Class
