' Provides the settings panel of the fractioning movement screen, where the default entry and exit
' operations are chosen and saved. Every handler reaches the configuration controller through the
' parent screen that is found in the visual tree. On the first load, the panel resets both
' operation details and fills them with the controller's defaults, and only then starts the dirty
' checker. The checker's dirty state enables or disables Button_Gravar. Saving sets and then saves
' the configuration and restarts the checker. Leaving through Escape or Voltar asks for
' confirmation when changes are unsaved, then hides the panel and returns focus to the parent
' screen.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports JaltaRio_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Funcoes

Public Class UC_Movimento_Prod_Serv_Fracionamento_Configuracoes

#Region "Propriedades"

    ''' <summary>
    ''' Watches the container assigned on the first load. Start is called again after each
    ''' successful save, so the saved state becomes the new unchanged baseline.
    ''' </summary>
    Private WithEvents _DChecker As New DirtyChecker

    ''' <summary>
    ''' Looked up again on every read, so this control must sit somewhere inside a
    ''' Tela_Movimento_Prod_Serv_Fracionamento, or every handler that uses it fails.
    ''' </summary>
    Public ReadOnly Property Tela_Pai As Tela_Movimento_Prod_Serv_Fracionamento
        Get
            Return Arvore_Visual.Localiza_Visual_Parent(Of Tela_Movimento_Prod_Serv_Fracionamento)(Me, Nothing)
        End Get
    End Property

#End Region

#Region "Rotinas Principais"

    Private Sub UC_Movimento_Prod_Serv_Fracionamento_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.Key = Key.F2 Then
            e.Handled = True
            ' F2 saves only when the checker has reported changes. Focus moves to the button
            ' before Gravar, so the field being edited loses focus first, just as it would on a
            ' mouse click.
            If Button_Gravar.IsEnabled Then
                Button_Gravar.Focus()
                Button_Gravar.Gravar()
            End If
        ElseIf e.Key = Key.Escape Then
            e.Handled = True
            ' Escape takes the same path as clicking Voltar, including the unsaved-changes
            ' confirmation.
            Button_Voltar_Click()
        End If

    End Sub

    Private Sub UC_Movimento_Prod_Serv_Fracionamento_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Focus is set on every Loaded, ahead of the first-load guard, so a panel shown again
        ' still gets focus. Without Corporate, focus goes to Voltar instead of the exit operation
        ' field.
        If Not Ambiente.Seguranca.Habilita_Corporate Then
            Button_Voltar.Focus()
        Else
            TextBox_Codigo_Op_Saida.Focus()
        End If

        ' A Static local keeps its value between Loaded events, so the setup below runs only once
        ' even though Loaded fires each time the panel is shown.
        Static _Primeira_Carga As Boolean = False
        If _Primeira_Carga Then Return
        _Primeira_Carga = True

        ' -----------------------------------------------------------------
        '   Configura Rotinas Dirty Check (apurador de registros modificados)
        ' -----------------------------------------------------------------
        _DChecker.Container = Tela_Em_Si

        ' -----------------------------------------------------------------
        '   Inicializa SubTabela Auxiliar (nos casos onde sempre existe apenas 1 registro cadastrado)
        ' com qualquer outro tipo de tabela, a lógica é completamente diferente.
        ' -----------------------------------------------------------------
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Entrada.Valor_Chave = 0
        ' Both details get key 0, which fits the single-record subtable described above.
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Saida.Valor_Chave = 0

        ' The defaults are assigned before Start, so the checker counts them as the unchanged
        ' baseline and not as user edits.
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Entrada.Valor_Salvar = Tela_Pai.Controlador.Controlador_Configuracoes.OPERACAO_ENTRADA_PADRAO
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Saida.Valor_Salvar = Tela_Pai.Controlador.Controlador_Configuracoes.OPERACAO_SAIDA_PADRAO

        ' Must run last; if it ran before the assignments above, they would mark the panel dirty
        ' and enable Button_Gravar at once.
        _DChecker.Start()


    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar.Click
        ' When the user declines, the panel stays open with its edits intact.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub

        ' Once the panel is hidden, the callback returns focus to the parent: the product code
        ' field with Corporate, or Button_Limpar otherwise.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True,
                                      Sub()
                                          If Ambiente.Seguranca.Habilita_Corporate Then
                                              Tela_Pai.TextBox_Codigo_Produto.Focus()
                                          Else
                                              Tela_Pai.Button_Limpar.Focus()
                                          End If
                                      End Sub)
    End Sub

#End Region

    Private Sub TextBox_Codigo_Op_Saida_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Codigo_Op_Saida.Clicou_Lupa
        ' Opens the exit operation search with the field's current text. The control passed after
        ' the title is TextBox_Codigo_Op_Entrada here and Button_Gravar in the entry lookup, which
        ' follows the same order as the fields.
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Saida.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                                               "Operações de Saída - Busca",
                                                                               TextBox_Codigo_Op_Entrada,
                                                                               Nothing,
                                                                               TextBox_Codigo_Op_Saida.Text,
                                                                               Nothing,
                                                                               Nothing,
                                                                               Nothing,
                                                                               "",
                                                                               Nothing,
                                                                               Nothing,
                                                                               New Thickness(100, 70, 100, 70),
                                                                               TextBox_Codigo_Op_Saida)
    End Sub

    Private Sub TextBox_Codigo_Op_Entrada_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles TextBox_Codigo_Op_Entrada.Clicou_Lupa
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Entrada.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                                               "Operações de Entrada - Busca",
                                                                               Button_Gravar,
                                                                               Nothing,
                                                                               TextBox_Codigo_Op_Entrada.Text,
                                                                               Nothing,
                                                                               Nothing,
                                                                               Nothing,
                                                                               "",
                                                                               Nothing,
                                                                               Nothing,
                                                                               New Thickness(100, 70, 100, 70),
                                                                               TextBox_Codigo_Op_Entrada)
    End Sub

    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar.Valida_Gravacao
        Try
            ' The values are set on the controller before they are saved. The checker restarts
            ' only if both calls succeed, which clears the dirty state and disables Button_Gravar.
            Tela_Pai.Controlador.Controlador_Configuracoes.Seta_Configuracoes()
            Tela_Pai.Controlador.Controlador_Configuracoes.Salvar_Configuracoes()
            _DChecker.Start()
        Catch ex As Exception
            ' Flags the failure to Button_Gravar. Because Start was skipped, the panel stays
            ' dirty, so the button stays enabled for another attempt.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=Button_Gravar)
        End Try

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' The button is usable exactly while unsaved changes exist.
        Button_Gravar.IsEnabled = e.Dirty
    End Sub

End Class
