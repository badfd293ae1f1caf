' Configuration panel placed inside a Tela_Movimento_Prod_Serv_VEF screen, used to edit the
' default entry and exit operations held by the parent's Controlador_Configuracoes. On first load
' it copies the stored defaults into the two detail objects and notifies their bindings. It then
' starts a DirtyChecker over Grid_Host, and the checker's dirty state enables or disables
' B_Gravar. The magnifier buttons open filtered searches, saving persists through the controller
' and resets the checker, and leaving asks before discarding unsaved changes and then hides the
' panel with an animation. F2 and Escape are routed to save and back.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_DirtyChecker
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports System.Linq.Expressions
Imports JaltaRio_Classe_Dados
Imports S9_Recursos
Imports S9_Classes

Public Class UC_Movimento_Prod_Serv_VEF_Configuracoes

    Private WithEvents _DChecker As New DirtyChecker

    ''' <summary>
    ''' Cached parent screen, filled lazily by Tela_Pai; it stays Nothing until the first access.
    ''' </summary>
    Private _Tela_Pai As Tela_Movimento_Prod_Serv_VEF

    'Tela Pai
    Private ReadOnly Property Tela_Pai As Tela_Movimento_Prod_Serv_VEF
        Get
            ' The visual tree is walked only while the cache is empty, so a lookup that finds no
            ' parent is repeated on the next access.
            If _Tela_Pai Is Nothing Then
                _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Movimento_Prod_Serv_VEF)(Me)
            End If
            Return _Tela_Pai
        End Get
    End Property


    Private Sub UC_Encomenda_Pedido_Compra_Configuracoes_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The static flag persists across later Loaded events for this instance, so the defaults
        ' and the DirtyChecker baseline are set up only once.
        Static Carregado As Boolean = False
        If Carregado Then Exit Sub
        Carregado = True

        ' Foca no módulo
        MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        '***********
        'Dirty
        '***********
        'Configuração do Dirty Checker
        _DChecker.Container = Grid_Host

#Disable Warning

        'Operação Padrão Entrada
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Entrada.Valor_Salvar = Tela_Pai.Controlador.Controlador_Configuracoes.OPERACAO_PADRAO_ENTRADA
        ' Raising the notification after assigning Valor_Salvar lets bound controls show the
        ' default; both defaults are filled before Start so they count as the clean state rather
        ' than edits.
        Tela_Pai.Controlador.Controlador_Configuracoes.Envia_Propriedade_Alterada("Detalhe_Operacao_Entrada")

        'Operação Padrão Saida
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Saida.Valor_Salvar = Tela_Pai.Controlador.Controlador_Configuracoes.OPERACAO_PADRAO_SAIDA
        Tela_Pai.Controlador.Controlador_Configuracoes.Envia_Propriedade_Alterada("Detalhe_Operacao_Saida")

#Enable Warning

        'Inicia o DirtyChecker
        _DChecker.Start()

    End Sub

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        'Se foi alterado habilita o botão Gravar
        B_Gravar.IsEnabled = e.Dirty
    End Sub

#Region "Selecionar"

    Private Sub Operacao_Entrada_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao_Entrada.Clicou_Lupa
        ' The search offers only operations with Entrada_Saida "E" and Tipo "CVE", is seeded with
        ' the typed text, and hands focus to Operacao_Saida afterwards.
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Entrada.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                           Tela_Pai.Tela_em_Si,
                                                                                           "Operações de Entrada - Busca",
                                                                                           Operacao_Saida,
                                                                                           Nothing,
                                                                                           Operacao_Entrada.Text,
                                                                                           Function(Operacao) Operacao.Entrada_Saida = "E" AndAlso
                                                                                                              Operacao.Tipo = "CVE")
    End Sub

    Private Sub Operacao_Saida_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao_Saida.Clicou_Lupa
        ' Same search for exit operations, filtered to Entrada_Saida "S" and Tipo "EVF", returning
        ' focus to B_Gravar.
        Tela_Pai.Controlador.Controlador_Configuracoes.Detalhe_Operacao_Saida.Selecionar(Tela_Pai.Tela_Raiz,
                                                                                            Tela_Pai.Tela_em_Si,
                                                                                            "Operações de Saída - Busca",
                                                                                            B_Gravar,
                                                                                            Nothing,
                                                                                            Operacao_Saida.Text,
                                                                                            Function(Operacao) Operacao.Entrada_Saida = "S" AndAlso
                                                                                                               Operacao.Tipo = "EVF")
    End Sub

#End Region

#Region "Botões"

    'Voltar
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Continues only when nothing is unsaved or the user agrees to discard the changes;
        ' otherwise the panel stays open untouched.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then Exit Sub

        ' Cancela os possíveis erros
        Tela_Pai.Controlador.Controlador_Configuracoes.Cancela_Alteracoes()

        'Aguarda o encerramento da animação e limpa a tela
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.TextBox_Cliente_Codigo.Focus())

    End Sub

#End Region

    Private Sub UC_Encomenda_Pedido_Compra_Configuracoes_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Handled is cleared only in Case Else, so F2 and Escape are swallowed even when their
        ' button is disabled and nothing happens.
        e.Handled = True ' Marca o evento como manipulado(evitando que execute teclas padrão)

        ' Sele o tipo de acesso
        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Focus()
                    B_Gravar.Gravar(False)
                End If

            Case Key.Escape
                If B_Voltar.IsEnabled Then
#Disable Warning BC42016 ' Conversão de "Boolean" para "Object"
                    B_Voltar.Focus()
#Enable Warning BC42016 ' Conversão de "Boolean" para "Object"
                    ' Escape goes through the same confirmation and cancel path as clicking
                    ' Voltar.
                    B_Voltar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            ' Alteração na tabela de configurações
            Tela_Pai.Controlador.Controlador_Configuracoes.Salvar_Configuracoes()

            ' Como salvou, reseta o _DChecker
            _DChecker.Start()

            ' Mostra o aviso de atualização para que saia e entre novamente para que as alterações sejam consideradas na tela/controlador
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Algumas configurações somente terão efeito ao fechar e abrir a tela novamente.", {"OK"},,, "OK", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Voltar,)

        Catch ex As Exception
            ' Flagging the error reports the failed save back to B_Gravar; the checker is not
            ' restarted, so the edits remain dirty and can be saved again.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Tamanho:=S9_Funcoes.Tamanhos_Dialogo_Modal.Medio, Retorno_Foco:=B_Gravar)
        End Try

    End Sub

End Class
