' Records loyalty point credits and debits for a customer. The controller is the DataContext, and
' a DirtyChecker watching Tela_Em_Si enables the save button only after the form changes. The
' customer comes from a lazily built search dialog or from a registration screen, and both paths
' write the same three values into the controller's Detalhe_Cli_For. Saving checks permission,
' calls Gravar_Linha, writes a log entry and restarts the dirty checker. The checker is first
' started in Loaded, and again after each save or new entry, so that state becomes the clean
' baseline.
Imports System.ComponentModel
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Boletos.Movimento
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Ambiente.Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classe_Dados.ExtensionMethods
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Seguranca.Classe_Segurancas
Imports S9_DirtyChecker
Imports S9_Utilitarios_Dados

Public Class LoyaltyPointsScreen
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Log origin for this screen, exposed read-only through Tela_Enum and passed to the help file
    ''' opened on F1.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Lancamento_Pontos_Cliente

    Public ReadOnly Property Tela_Enum() As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    ''' <summary>
    ''' The controller is both the binding source and the holder of Linha, Valor, Valor_Dif and the
    ''' Detalhe_* lookups that the save handler reads.
    ''' </summary>
    Public WithEvents Controlador As Classe_Financeiro_Pontos_Lancamento
    Private _Espera_Circular As New Espera_Circular
    ''' <summary>
    ''' Created on first use by the add-customer button and reused afterwards, so its Fechou_Tela
    ''' and Gravou_Cli_For events stay wired to this screen.
    ''' </summary>
    Private WithEvents _Cad_Cliente As Tela_Cli_For
    Protected WithEvents DChecker As New DirtyChecker
    Private WithEvents _Pesquisa_Fornecedor_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' These hold the Loaded/Unloaded handlers last attached to the search dialog, so the next
    ''' opening can detach them before attaching new ones.
    ''' </summary>
    Private _Funcao_Minimizar_Atual As RoutedEventHandler
    Private _Funcao_Maximizar_Atual As RoutedEventHandler

    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        Controlador = New Classe_Financeiro_Pontos_Lancamento(Enumerador.Financeiro.Tela_De_Origem.Tela_Fid_Ponto_Lanc)
        ' The controller is created first so bindings resolve against it, and the dirty checker
        ' gets its container here but is not started until Loaded.
        DataContext = Controlador
        DChecker.Container = Tela_Em_Si
    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As System.Windows.DependencyObject, ByVal e As S9_DirtyChecker.DirtyChangedEventArgs) Handles DChecker.DirtyChanged
        ' Because F2 checks B_Gravar.IsEnabled, an unchanged form cannot be saved from the
        ' keyboard either.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub Tela_Recebimento_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles MyClass.KeyDown
        ' The key is claimed up front and released in Case Else, so only F1, F2, F5 and Escape are
        ' consumed and every other key reaches the child controls.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Gravar(False)
                End If
            Case Key.F5
                If B_Novo.IsEnabled Then
                    B_Novo_Click()
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Fechar(False)
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Filial.Clicou_Lupa
        ' Opens the branch lookup through the controller's Detalhe_Filial, seeded with the text
        ' currently typed in Filial.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Cliente_Fornecedor_Codigo, Nothing,
                                       Filial.Text, Nothing, Nothing, Nothing, "", {"Nome", "Código"}, Nothing, New Thickness(10, 30, 10, 30), Filial,
                                       False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub B_Adicionar_Fornecedor_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Fornecedor.Click
        ' The wait overlay is shown first; its completion callback builds the registration screen
        ' on first use and displays it.
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular, Tela_Raiz, Nothing, False, 50, 0, True, Sub()
                                                                                                   If _Cad_Cliente Is Nothing Then _Cad_Cliente = New Tela_Cli_For
                                                                                                   _Cad_Cliente.Exibir_Sem_Tela_Busca(Tela_Raiz, Tela_Em_Si, Visibility.Visible, "", False, Ambiente.Estilo_Borda_Fundo_Modulos.Outros, Nothing, Menu_Pai)
                                                                                               End Sub, Nothing, True, Nothing)
    End Sub

    Private Sub _Cad_Cliente_Fechou_Tela() Handles _Cad_Cliente.Fechou_Tela
        ' Closing registration without saving hides the registration screen, then hides the
        ' overlay and returns focus to the add button.
        Modulo_Animacoes.Ocultar_Tela(_Cad_Cliente, 300, 0, True, Sub()
                                                                      Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                                      B_Adicionar_Fornecedor.Focus()
                                                                  End Sub, False, Nothing)
    End Sub

    Private Sub _Cad_Cliente_Gravou_Cli_For(ByVal Cli_For As Cli_For) Handles _Cad_Cliente.Gravou_Cli_For
        ' Desabilita_Buscas brackets the code, order and name assignments, the same sequence used
        ' when the search dialog returns; a Nothing customer only closes the screens.
        If Cli_For IsNot Nothing Then
            Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
            Controlador.Detalhe_Cli_For.Valor_Chave = Cli_For.Codigo
            Controlador.Detalhe_Cli_For.Valor_Salvar = Cli_For.Ordem
            Controlador.Detalhe_Cli_For.Valor_Detalhe = Cli_For.Nome
            Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
        End If
        Modulo_Animacoes.Ocultar_Tela(_Cad_Cliente, 300, 0, True, Sub()
                                                                      Modulo_Animacoes.Ocultar_Tela(_Espera_Circular, 300, 0, True, Nothing, False, Nothing)
                                                                      ' After a save, focus goes to Descricao, because the
                                                                      ' customer field is already filled.
                                                                      Descricao.Focus()
                                                                  End Sub, False, Nothing)
    End Sub

    Private Sub Cliente_Fornecedor_Codigo_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Cliente_Fornecedor_Codigo.Clicou_Lupa

        ' Focus goes to Descricao after a selection and back to the code field when the search is
        ' cancelled.
        Prepara_Fornecedor_Cliente(Descricao, Cliente_Fornecedor_Codigo.Text, Cliente_Fornecedor_Codigo)
    End Sub

    Private Sub Cliente_Clicado(ByVal sender As Object, ByVal e As JaltaRioControls.Botao_Clicado_EventArgs)

        ' The clicked item is read as a View_Financeiro_Credito, and its Ordem_Cli_For selects the
        ' customer shown in the information screen.
        Dim Item As View_Financeiro_Credito = e.Item

        Dim Tela As New Tela_Informacoes(Item.Ordem_Cli_For, B_Gravar, Ambiente.Estilo_Borda_Fundo_Modulos.Cadastros)

        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' The dialog is built only on the first call and reused afterwards, but its resize handlers
    ''' are replaced on every call so they capture the current host window.
    ''' </summary>
    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control)
        If _Pesquisa_Fornecedor_Cliente Is Nothing Then
            ' The IIf condition is the literal False, so the title is always "Clientes - Busca".
            _Pesquisa_Fornecedor_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(False, "Fornecedores", "Clientes") & " - Busca",
                                                                          {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Outros", "Estilo_Borda_Externa_Outros", "Nome", New CustomerSupplierSearchFilterView,
                                                                          Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Todas, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

            AddHandler _Pesquisa_Fornecedor_Cliente.Alterou_Template,
                Sub()
                    ' Photos are searched only while the full layout "Busca_Completa_CliFor" is
                    ' active. The value is recomputed on every template change and set once below
                    ' for the initial layout.
                    _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
                End Sub

            _Pesquisa_Fornecedor_Cliente.Controlador.Pesquisar_Fotos = _Pesquisa_Fornecedor_Cliente.Layout_Inicial = "Busca_Completa_CliFor"

            ' The filter is reset, then limited to active records of the customer type only, three
            ' per page.
            With _Pesquisa_Fornecedor_Cliente.Controlador.Controlador_Filtro
                .Limpar_Propriedades()
                .Tipo_Cliente = True
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                .Tipo_Fornecedor = False
                .Tipo_Funcionario = False
                .Ativo = True
                .Registros_Pagina = 3
            End With

            ' The minimum size is taken from this screen's actual size at the moment the dialog is
            ' first built and is not updated later.
            _Pesquisa_Fornecedor_Cliente.MinHeight = Me.ActualHeight
            _Pesquisa_Fornecedor_Cliente.MinWidth = Me.ActualWidth
        End If

        If _Pesquisa_Fornecedor_Cliente IsNot Nothing Then

            Dim _hostWindow As Window = Janela_Responsavel
            Dim _animatedElement As FrameworkElement = Me

            ' The target size is the fixed 432 x 808 plus the dialog padding. For example, a
            ' padding of 10 on each side gives a height of 452 and a width of 828.
            Dim _targetHeight As Decimal = 432 + (_Pesquisa_Fornecedor_Cliente.Padding.Top + _Pesquisa_Fornecedor_Cliente.Padding.Bottom)
            Dim _targetWidth As Decimal = 808 + (_Pesquisa_Fornecedor_Cliente.Padding.Right + _Pesquisa_Fornecedor_Cliente.Padding.Left)

            ' Attached to the dialog's Unloaded event, this shrinks the screen back to Tela_Raiz's
            ' minimum size over 100 ms and fixes the final size when each animation ends.
            Dim Funcao_Minimizar As RoutedEventHandler = Sub()
                                                             Modulo_Animacoes.Animar_Altura(_animatedElement, CInt(_animatedElement.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                                            Sub() _animatedElement.Height = Tela_Raiz.MinHeight, True)

                                                             Modulo_Animacoes.Animar_Largura(_animatedElement, CInt(_animatedElement.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                                             Sub() _animatedElement.Width = Tela_Raiz.MinWidth, True)
                                                         End Sub

            ' Attached to Loaded, this grows the screen to the target size. Each animation's
            ' completion also resizes a JaltaRioJanela_Host window in the other dimension.
            Dim Funcao_Maximizar As RoutedEventHandler = Sub()
                                                             Modulo_Animacoes.Animar_Altura(_animatedElement, CInt(_animatedElement.ActualHeight), CInt(_targetHeight), Nothing, 100, 0,
                                                                                            Sub()
                                                                                                _animatedElement.Height = _targetHeight
                                                                                                ' The host window is resized only when it is a
                                                                                                ' JaltaRioJanela_Host; any other window keeps its
                                                                                                ' size.
                                                                                                If TypeOf _hostWindow Is JaltaRioJanela_Host Then
                                                                                                    _hostWindow.Width = _targetWidth
                                                                                                End If
                                                                                            End Sub, False)

                                                             Modulo_Animacoes.Animar_Largura(_animatedElement, CInt(_animatedElement.ActualWidth), CInt(_targetWidth), Nothing, 100, 0,
                                                                                             Sub()
                                                                                                 _animatedElement.Width = _targetWidth
                                                                                                 If TypeOf _hostWindow Is JaltaRioJanela_Host Then
                                                                                                     _hostWindow.Height = _targetHeight
                                                                                                 End If
                                                                                             End Sub, False)
                                                         End Sub

            ' Removing the previous pair first keeps exactly one minimize/maximize pair attached,
            ' however many times the search is opened. On the first call both fields are Nothing.
            If _Funcao_Minimizar_Atual IsNot Nothing Then RemoveHandler _Pesquisa_Fornecedor_Cliente.Unloaded, _Funcao_Minimizar_Atual
            If _Funcao_Maximizar_Atual IsNot Nothing Then RemoveHandler _Pesquisa_Fornecedor_Cliente.Loaded, _Funcao_Maximizar_Atual
            _Funcao_Minimizar_Atual = Funcao_Minimizar
            _Funcao_Maximizar_Atual = Funcao_Maximizar
            AddHandler _Pesquisa_Fornecedor_Cliente.Unloaded, Funcao_Minimizar
            AddHandler _Pesquisa_Fornecedor_Cliente.Loaded, Funcao_Maximizar

        End If

        ' The result arrives through Terminou_Pesquisa, and focus returns to Retorno_Foco or
        ' Retorno_Foco_Cancelamento.
        _Pesquisa_Fornecedor_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Retorno_Foco, Texto_Inicial, New Thickness(10, 40, 10, 40), Retorno_Foco_Cancelamento, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)

    End Sub

    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor_Cliente.Terminou_Pesquisa
        ' A cancelled search leaves the current customer untouched.
        If Cancelado = True Then Exit Sub
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = True
        Controlador.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Cli_For.Desabilita_Buscas = False
    End Sub

    Private Sub B_Gravar_Click(sender As Object, e As JaltaRioControls.Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        ' A line whose Ordem is 0 is new and needs the Incluir right; any other value needs
        ' Editar. A denial returns without setting e.Ocorreu_Erro.
        If Not Consultar_Seguranca(Usuario_Atual.Instancia.Ordem, "Lancamento_Pontos_Cliente", If(Controlador.Linha.Ordem = 0, Tipo_Funcao.Incluir, Tipo_Funcao.Editar), B_Gravar, "", True) Then
            Exit Sub
        End If

        ' Moving focus to the button makes a field still being edited lose focus, which pushes its
        ' value for bindings that update on lost focus.
        B_Gravar.Focus()

        Dim _Controle_Foco As Object = B_Gravar
        Dim Mensagem As String

        Try
            Controlador.Gravar_Linha()
            ' When Valor_Dif is "+" the entry is a credit, otherwise a debit. For example, Valor
            ' 50 and customer code 12 produce "Realizado crédito de 50 pontos - Cliente 12 "
            ' followed by the customer name.
            Mensagem = String.Format("Realizado {0} de {1} pontos - Cliente {2} {3}",
                                     If(Controlador.Valor_Dif = "+", "crédito", "débito"),
                                     Controlador.Valor,
                                     Controlador.Detalhe_Cli_For.Valor_Chave,
                                     Controlador.Detalhe_Cli_For.Valor_Detalhe)

            Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Tela_Fidelidade_Pontos_Cliente, [Enum].Acao_INTERMEDIARIO.Nenhum, Mensagem)

            ' Restarting the checker takes the saved state as the new baseline, which disables
            ' B_Gravar until the next edit.
            DChecker.Start()

            B_Novo.Focus()
        Catch ex As Campo_Obrigatorio_Branco
            ' The error's field name picks the control that receives the message and the focus.
            ' Both the customer and supplier type names map to the code field, and an unmatched
            ' name leaves B_Gravar as the target.
            Select Case ex.Nome_Campo
                Case "Filial"
                    _Controle_Foco = Filial
                Case Ex_Enumeradores.Ler_Nome(Enumerador.Tipos_Cliente.Cliente), Ex_Enumeradores.Ler_Nome(Enumerador.Tipos_Cliente.Fornecedor)
                    _Controle_Foco = Cliente_Fornecedor_Codigo
                Case "Descrição"
                    _Controle_Foco = Descricao
                Case "Tipo"
                    _Controle_Foco = Acao_Combo
                Case "Valor"
                    _Controle_Foco = Adic_Ret_Valor
            End Select

            ' _Controle_Foco is typed as Object, so Mensagem_Erro is resolved late-bound on
            ' whichever control was chosen.
            _Controle_Foco.Mensagem_Erro = ex.Message
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, _Controle_Foco, Nothing, "", TextAlignment.Center, False, True, False)
            ' Setting Ocorreu_Erro reports the failed save back to the save button.
            e.Ocorreu_Erro = True
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, B_Gravar, Nothing, "", TextAlignment.Center, False, True, False)
            e.Ocorreu_Erro = True
        End Try
    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click
        ' The user must confirm discarding unsaved changes before the form is reset.
        If DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) = False Then Exit Sub

        ' Pausing the checker keeps the reset from counting as an edit, and Start then takes the
        ' empty form as the baseline.
        DChecker.Pausado = True
        Controlador.Nova_Linha()
        Limpa_Mensagens_Erro(Me)
        Filial.Focus()
        DChecker.Start()
    End Sub

    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' Errors from the controller's search are shown here; after the dialog closes, focus moves
        ' to the next element.
        e.Handled = True

        If e.Exception IsNot Nothing Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                           Sub() Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), "", TextAlignment.Center, False, True, False)
        End If
    End Sub

    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As JaltaRioControls.ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        ' Declining the discard prompt sets e.Cancelar, which keeps the screen open.
        If Not DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            e.Cancelar = True
            Exit Sub
        End If
    End Sub

    ''' <summary>
    ''' WPF can raise Loaded again when an element re-enters the visual tree. This flag limits the
    ''' initial focus and the first checker start to the first Loaded event.
    ''' </summary>
    Dim oneTime As Boolean

    Private Sub Tela_Lanc_Credito_Loaded(sender As Object, e As RoutedEventArgs) Handles MyClass.Loaded

        If oneTime Then Return
        oneTime = True

        Me.Filial.Focus()
        DChecker.Start()
    End Sub
End Class
