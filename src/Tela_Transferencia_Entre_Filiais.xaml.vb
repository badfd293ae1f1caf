' Drives a WPF edit screen for transfers between branches: it loads, starts, finalizes, reverses
' and deletes one transfer record through a controller shared with the parent search screen.
' Configura must run first, because it takes the controller from the parent, wires the Dados and
' Produtos user controls back to this screen and sets the DataContext. A DirtyChecker watches
' Grid_Host for unsaved edits; it is paused before the record is swapped and restarted afterwards,
' so the new values become the clean baseline. Navigation, new, back and close all ask the
' DirtyChecker first, and they add a second prompt when a saved transfer is still pending. The
' Iniciar button is enabled only while the checker reports changes.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Classe_Dados.Excecoes
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Seguranca
Imports S9_Sync_Classes
Imports S9_Utilitarios_Dados

Public Class Tela_Transferencia_Entre_Filiais
    Inherits UserControl
    Implements ITela_Edicao_Local

#Region " Tela - Geral "

    ''' <summary>
    ''' Spinner shown by Exibir_Espera_Circular and cleared by Ocultar_Espera_Circular; the two
    ''' calls are meant to be used in pairs.
    ''' </summary>
    Private _Espera_Circular_Transf As Espera_Circular

    ''' <summary>
    ''' Fixed identity of this screen, used to open the F1 help and as the screen argument in
    ''' Grava_Log.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Transferencia
        End Get
    End Property

    ''' <summary>
    ''' Animations are cancelled and the work is handed to Iniciar_Transferencia, which runs
    ''' asynchronously and shows its own error dialogs.
    ''' </summary>
    Private Sub B_Iniciar_Transferencia_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Iniciar_Transferencia.Valida_Gravacao
        e.Cancelar_Animacoes = True
        Iniciar_Transferencia()
    End Sub

    ''' <summary>
    ''' Controla se a tela em questão está em operação de edição, pois a mesma tem métodos assíncronos
    ''' </summary>
    ''' <remarks></remarks>
    Private _Editando As Boolean = False

    ''' <summary>
    ''' Declared WithEvents so this screen handles Confirmar_Desefetivacao and the series and lot
    ''' error events; it is assigned in Configura from the parent screen's controller.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Saida_Tela_Transferencia

    ''' <summary>
    ''' Usado para verificar se o DataContext foi mudado e ainda não foi gravado
    ''' </summary>
    ''' <remarks></remarks>
    Private WithEvents _DChecker As New DirtyChecker()
    ''' <summary>
    ''' Controle UserControl de Dados
    ''' </summary>
    ''' <remarks></remarks>
    Private _UC_Transferencia_Dados As UC_Transferencia_Filiais_Dados
    ''' <summary>
    ''' Controle UserControl de Produtos
    ''' </summary>
    ''' <remarks></remarks>
    Private _UC_Transferencia_Produtos As UC_Transferencia_Filiais_Produtos

    Private Tela_Espera As New Espera_Circular()

    Public ReadOnly Property UC_Transferencia_Produtos As UC_Transferencia_Filiais_Produtos
        Get
            Return _UC_Transferencia_Produtos
        End Get
    End Property

    Public Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais))
            _Tela_Pai = value
        End Set
    End Property

    Public ReadOnly Property Controlador As Classe_Saida_Tela_Transferencia
        Get
            Return _Controlador
        End Get
    End Property

    Public ReadOnly Property DChecker As DirtyChecker
        Get
            Return _DChecker
        End Get
    End Property

    Public Sub New()

        InitializeComponent()

        ' The checker watches the bindings under Grid_Host, and with Verificar_ItemsSourceChanged
        ' off, replacing a list's ItemsSource is not treated as an edit.
        _DChecker.Container = Grid_Host
        _DChecker.Verificar_ItemsSourceChanged = False

        ' The second slider tab stays disabled until code elsewhere enables it through
        ' Habilita_Menus_Slider.
        Habilita_Menus_Slider(False)

    End Sub

#End Region

#Region " ITela_Edicao "

    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais)

    ''' <summary>
    ''' The DirectCast throws InvalidCastException if the parent is not the exact generic search
    ''' screen for Movimento and Movimento_Transferencia_Detalhes, so this screen only works under
    ''' that parent.
    ''' </summary>
    Public Sub Configura(Tela_Pai As Tela_Busca_Simples) Implements ITela_Edicao_Local.Configura

        _Tela_Pai = DirectCast(Tela_Pai, Tela_Busca_Simples(Of S9DbContext, Movimento, Movimento_Transferencia_Detalhes, Classe_Saida_Tela_Transferencia, Tela_Transferencia_Entre_Filiais))

        'Define o controlador da tela de edição, como sendo o mesmo da tela pai
        _Controlador = _Tela_Pai.Controlador

        'Puxa a instancia do controle de usuário
        _UC_Transferencia_Dados = Slider_Menu.Retorna_UserControl(Of UC_Transferencia_Filiais_Dados)()
        _UC_Transferencia_Dados.Tela_Pai = Me

        'Puxa a instancia do controle de usuário
        _UC_Transferencia_Produtos = Slider_Menu.Retorna_UserControl(Of UC_Transferencia_Filiais_Produtos)()
        _UC_Transferencia_Produtos.Tela_Pai = Me

        'Seta o DataContext
        _UC_Transferencia_Produtos.PART_Editar.DataContext = Me.Controlador
        _UC_Transferencia_Produtos.PART_Remover.DataContext = Me.Controlador
        DataContext = Me.Controlador

    End Sub

    'Antes de carregar a tela, verifica se realmente deve
    <DebuggerStepThrough()>
    Public Async Sub Editar(Valor_Localizar As Object, Optional Volta_Primeira_Aba As Boolean = True,
                      Optional Procura_Codigo As Object = 0, Optional Usar_Ordem As Boolean = False) Implements ITela_Edicao_Local.Editar

        ' Editar is Async Sub, so callers do not wait for it; _Editando stays True until the
        ' search completes, and during that time Busca_Lateral_Preparando_Para_Mover refuses to
        ' move the side list.
        Dim Ordem_Localizar As Object = Valor_Localizar

        _Editando = True

        'Pesquisa o registro
        Await Controlador.Pesquisa_Linha(Ordem_Localizar, Procura_Codigo, Usar_Ordem)

        'Se a tela ainda não estiver sendo exibida, exibe
        If Parent Is Nothing Then Tela_Pai.Exibe_Tela_Edicao()

        'Seleciona a primeira aba do Slider
        If Volta_Primeira_Aba Then
            'Seleciona a aba 'Dados'
            Slider_Menu.Seleciona_UserControl(Of UC_Transferencia_Filiais_Dados)(Nothing, Nothing)
        End If

        'Se não achou o registro na busca, exibe aviso e retorna do popular
        If Controlador.Achou_Linha = False Then
            ' When nothing was found, the notice returns focus to B_Novo, and the checker is still
            ' restarted and _Editando cleared, the same as on the success path.
            Dialogo_Modal.Mostrar("Atenção", "O registro não foi encontrado.", B_Novo, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Definir_Automaticamente)
            _DChecker.Start()
            _Editando = False
            Exit Sub
        End If

        'Seta foco
        Setar_Foco(Valor_Localizar)

        ' Starting the checker only after the record is loaded makes the loaded values the clean
        ' state, so the load itself never enables Iniciar.
        _DChecker.Start()

        _Editando = False

    End Sub

    ''' <summary>
    ''' Sub para iniciar a Rotina de saída de produtos caso o funcioário não inicie o módulo no cadastro da Transferencia (Inciado por uma venda)
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Inicia_Rotina_Checkout_Movimento()
        'Caso o movimento aberto pelo funcionário esteja também aberto em outro checkout
        If Controlador.Linha.Ordem_Funcionario_Checkout = Ambiente.Usuario_Atual.Instancia.Ordem Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Você ja abriu esta transferência em outro computador.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
            Controlador.Controlador_Checkout.Libera_Movimento = False
            Controlador.Nova_Linha()
            Exit Sub
        End If

        Dim Fila_De_Funcionario As New Tela_Fila_De_Funcionarios(Controlador)
        ' Otherwise a queue screen is opened over Tela_Raiz, and when it raises Fechou_Tela a new
        ' blank record is created through NovaLinhaAoFecharTela.
        Modulo_Animacoes.Exibir_Tela(Fila_De_Funcionario, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

        AddHandler Fila_De_Funcionario.Fechou_Tela, AddressOf NovaLinhaAoFecharTela

    End Sub

    Private Sub NovaLinhaAoFecharTela()
        Controlador.Nova_Linha()
    End Sub

    ''' <summary>
    ''' Returns False when there is no parent or the user keeps unsaved changes, and True after the
    ''' screen has been reset. A Novo_Codigo other than 0 skips both creating a new line and
    ''' restarting the checker.
    ''' </summary>
    Public Function Novo(Optional ByVal Verificar_DChecker As Boolean = False, Optional ByVal Novo_Codigo As Object = 0, Optional Ignorar_Foco As Boolean = False) As Boolean Implements ITela_Edicao_Local.Novo

        If Tela_Pai Is Nothing Then Return False

        'Se a tela já não está em modo de edição
        If Verificar_DChecker Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Iniciar_Transferencia,
                   "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Return False
        End If

        'Gera uma linha nova
        If Novo_Codigo = 0 Then
            ' The checker is paused before Nova_Linha so that clearing the bound fields does not
            ' count as user edits; the restart further down sets the blank record as the baseline.
            _DChecker.Pausado = True
            Tela_Pai.Controlador.Nova_Linha()
        End If

        'Limpa as mensagens de erro
        S9_Funcoes.Funcoes.Limpa_Mensagens_Erro(Me)

        'Limpa o campo de busca
        Busca_Lateral.Limpar(True)

        'Seta o foco
        Setar_Foco(Novo_Codigo, Ignorar_Foco)

        'Altera a visibilidade dos controles
        B_Iniciar_Transferencia.Content = "Iniciar"

        'Se a tela ainda não estiver sendo exibida, exibe
        If Parent Is Nothing Then Tela_Pai.Exibe_Tela_Edicao()

        'Liga o verificador para buscar alterações
        If Novo_Codigo = 0 Then _DChecker.Start()

        'Seleciona a aba 'Dados'
        Slider_Menu.Seleciona_UserControl(Of UC_Transferencia_Filiais_Dados)(Nothing, Nothing)

        'Desabilita as abas do Slider
        Habilita_Menus_Slider(False)
        Return True

    End Function

    ''' <summary>
    ''' Focus goes to the Dados Descricao field when it is enabled; otherwise keyboard focus moves
    ''' to the next element after this control. Ignorar_Foco lets callers skip focusing entirely.
    ''' </summary>
    Public Sub Setar_Foco(Optional ByVal Valor_Localizar As Object = 0, Optional Ignorar_Foco As Boolean = False) Implements ITela_Edicao_Local.Setar_Foco

        If Ignorar_Foco Then Exit Sub
        'Seta coloca o foco no primeiro controle da tela 
        If _UC_Transferencia_Dados.Descricao.IsEnabled Then
            _UC_Transferencia_Dados.Descricao.Focus()
        Else
            Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
        End If

    End Sub

#End Region

#Region " Eventos UserControl "

    ''' <summary>
    ''' The controller may show the creation date only while the first slider tab (index 0) is
    ''' selected; any other tab turns it off.
    ''' </summary>
    Private Sub Slider_Menu_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Menu.SelectionChanged
        Controlador.Controlador_Saida_Transferencia.Permite_Exibir_Data_Criacao = (Slider_Menu.SelectedIndex = 0)
    End Sub

#End Region

#Region " Eventos Saida "

    ''' <summary>
    ''' Before the side list moves, the move is cancelled if the list is disabled or an Editar call
    ''' is still running, and also if the user keeps unsaved changes. When the move goes ahead the
    ''' checker is paused, and the following Editar restarts it.
    ''' </summary>
    Private Sub Busca_Lateral_Preparando_Para_Mover(sender As Object, ByRef e As Preparando_Para_MoverEventArgs) Handles Busca_Lateral.Preparando_Para_Mover

        'Se a tela estiver sendo editada sai sem fazer nada. Se a busca estiver desabilitada sai sem fazer nada.
        If (Busca_Lateral.IsEnabled = False OrElse _Editando = True) Then
            e.Cancelar_Mover = True
            Exit Sub
        End If

        'Antes de mover a View, chama o DirtyChecker para verificar se o Model permite a troca.
        e.Cancelar_Mover = Not _DChecker.Confirma_Cancelar_Alteracoes(B_Iniciar_Transferencia,
                                "Existem alterações não gravadas. Deseja sair assim mesmo?", False)
        If Not e.Cancelar_Mover Then
            'Se continuar, pausa o dirty checker
            _DChecker.Pausado = True
        End If

    End Sub

    Private Sub Busca_Lateral_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Busca_Lateral.SelectionChanged

        ' An index of -1 means the selection was cleared, for example by Busca_Lateral.Limpar in
        ' Novo, so there is nothing to load.
        If Busca_Lateral.SelectedIndex = -1 Then Exit Sub

        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Iniciar_Transferencia,
                            "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
            Exit Sub
        End If

        ' Selecting the transfer that is already open does not reload it. For any other transfer,
        ' Editar is called by Ordem_Movimento, with Usar_Ordem True, and stays on the current tab.
        If Controlador.Controlador_Saida_Transferencia.Linha.Ordem_Movimento = DirectCast(Busca_Lateral.SelectedItem, Movimento_Transferencia_Detalhes).Ordem_Movimento Then Exit Sub
        Editar(DirectCast(Busca_Lateral.SelectedItem, Movimento_Transferencia_Detalhes).Ordem_Movimento, False, 0, True)

    End Sub

    Private Sub B_Efetivar_Transferencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Efetivar_Transferencia.Click

        'Verifica se existe alguma alteração não gravada
        With DChecker.Verifica_DirtyCheck(False)
            If .Dirty Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Existem alterações não gravadas. Será necessário gravar antes de prosseguir.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Iniciar_Transferencia, Nothing, "", TextAlignment.Center, False, True, False)
                Exit Sub
            End If
        End With

        'Efetiva a Transferência
        Efetivar_Transferencia()

    End Sub

#End Region

#Region "Eventos Controles de Tela"

#Region "Botões de Controle de Tela"

    ''' <summary>
    ''' Runs before the screen closes. Setting e.Cancelar keeps it open, and the checkout is
    ''' released only when the close actually proceeds.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_Antes_Fechar(ByVal sender As Object, ByVal e As ControleTelaEventArgs) Handles Botoes_Controle_Tela.Antes_Fechar

        'Verificação para fechar tela apenas 1x
        Static _confirmouFechamento As Boolean = False
        If _confirmouFechamento = True Then Exit Sub

        If DChecker.IsDirty Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Iniciar_Transferencia,
                             "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                e.Cancelar = True
            End If
            _confirmouFechamento = Not e.Cancelar
        Else
            ' A clean screen can still hold a saved transfer (Ordem not 0) whose situation code
            ' equals Pendente; in that case the user must confirm leaving an unfinished transfer,
            ' and answering "Não" cancels the close.
            If Controlador.Linha.Ordem <> 0 AndAlso Controlador.Controlador_Saida_Transferencia.Linha.Situacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Situacao_Transferencia.Pendente) Then

                If Dialogo_Modal.Mostrar("Atenção", "Esta transferência ainda não foi concluída. Deseja sair assim mesmo?", B_Voltar, {"Sim", "Não"},
                                        {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Definir_Automaticamente) = "Não" Then

                    e.Cancelar = True
                End If
                _confirmouFechamento = Not e.Cancelar
            End If
        End If

        'Fecha o Checkout de Produtos caso esteja aberto
        If Not e.Cancelar AndAlso Controlador.Controlador_Checkout IsNot Nothing Then Controlador.Controlador_Checkout.Fechou_Movimento(Controlador.Linha.Ordem)

    End Sub

    Private Sub MenuItem_Opcoes_Transferencia_Click(sender As Object, e As RoutedEventArgs) Handles MenuItem_Opcoes_Transferencia.Click

        If Not Classe_Permissoes_Telas_Configuracao.TRANSFERENCIA Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para acessar a tela de configurações.",
                           Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, Nothing, New Dialogo.CallBack_Opcional(AddressOf MoverFocoAposConfiguracoes), "", TextAlignment.Center, False, True, False)
            Exit Sub
        End If

        Dim Tela_Configuracao As New Tela_Transferencia_Entre_Filiais_Configuracoes(Me)
        Modulo_Animacoes.Exibir_Tela(Tela_Configuracao, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Tela_Configuracao.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next)), Nothing, True, Nothing)

    End Sub

    Private Sub MoverFocoAposConfiguracoes()
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
    End Sub

    ''' <summary>
    ''' Follows the same prompts as closing the screen, but instead of cancelling an event it
    ''' returns early, and when the user goes ahead it releases the checkout and asks the parent to
    ''' remove this screen.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        If DChecker.IsDirty Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Iniciar_Transferencia, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                Exit Sub
            End If

        Else
            If Controlador.Linha.Ordem <> 0 AndAlso Controlador.Controlador_Saida_Transferencia.Linha.Situacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Situacao_Transferencia.Pendente) Then
                If Dialogo_Modal.Mostrar("Atenção", "Esta transferência ainda não foi concluída. Deseja sair assim mesmo?", B_Voltar, {"Sim", "Não"},
                                        {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Definir_Automaticamente) = "Não" Then

                    Exit Sub
                End If
            End If
        End If

        If Controlador.Controlador_Checkout IsNot Nothing Then Controlador.Controlador_Checkout.Fechou_Movimento(Controlador.Linha.Ordem)

        Tela_Pai.Remove_Tela()

    End Sub

    Private Sub _DChecker_DirtyChanged(ByVal sender As DependencyObject, ByVal e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged

        ' Iniciar is enabled only while there are unsaved changes. Because Novo and the other
        ' paths restart the checker, the button turns off again after every reset or load.
        B_Iniciar_Transferencia.IsEnabled = CBool(e.Dirty)

    End Sub

    Private Sub B_Novo_Click() Handles B_Novo.Click

        If DChecker.IsDirty Then
            If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Iniciar_Transferencia, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then
                Exit Sub
            End If
        Else
            ' For a saved pending transfer whose type is Entrada and which already has a
            ' Data_Transferencia, the pending prompt is skipped and Novo(True) runs with its own
            ' dirty check; every other pending transfer asks first.
            If Not Controlador.Linha.Ordem = 0 And Controlador.Controlador_Saida_Transferencia.Linha.Situacao = Ex_Enumeradores.Ler_Codigo(Enumerador.Situacao_Transferencia.Pendente) Then
                If Controlador.Controlador_Saida_Transferencia.Linha.Tipo_Transferencia = Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Transferencia.Entrada) Then

                    If Controlador.Controlador_Saida_Transferencia.Linha.Data_Transferencia IsNot Nothing Then
                        Novo(True)
                        Exit Sub
                    End If
                End If

                If Dialogo_Modal.Mostrar("Atenção", "Esta transferência ainda não foi concluída. Deseja sair assim mesmo?", B_Novo, {"Sim", "Não"},
                                        {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Definir_Automaticamente) = "Não" Then
                    Exit Sub
                End If
            End If
        End If
        Novo()

    End Sub

    ''' <summary>
    ''' The controller raises this event before it reverses a transfer, and setting Cancelar on the
    ''' argument stops the reversal. A non-blank Mensagem_Complementar is put on its own line above
    ''' the standard question, for example "X" followed by a newline and then "Deseja realmente
    ''' desefetivar esta Transferência?".
    ''' </summary>
    Private Sub Confirmar_Desefetivacao(ByVal Argumento As Classe_Movimento.Confirmar_DesefetivacaoEventArgs) Handles _Controlador.Confirmar_Desefetivacao
        Dim Mensagem_Padrao As String = "Deseja realmente desefetivar esta Transferência?"

        If Argumento.Mensagem_Complementar IsNot Nothing AndAlso Argumento.Mensagem_Complementar.Trim.Length > 0 Then
            Mensagem_Padrao = Argumento.Mensagem_Complementar & vbNewLine & Mensagem_Padrao
        End If

        Dim Resultado As String = Dialogo_Modal.Mostrar("Atenção", Mensagem_Padrao, B_Desefetivar_Transferencia, {"Sim", "Não"},
                                                               {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Definir_Automaticamente)
        If Resultado = "Não" Then
            Argumento.Cancelar = True
            Exit Sub
        End If

    End Sub

    Private Sub B_Desefetivar_Transferencia_Click(sender As Object, e As RoutedEventArgs) Handles B_Desefetivar_Transferencia.Click

        Dim Identificador_Log As String
        Dim Descricao_Log As String

        Try

            ' Validation throws when the reversal is not allowed, and the catch below shows that
            ' message with focus on B_Apagar.
            Controlador.Validar_Desefetivar_Transferencia()

            ' The reversal is followed by a deletion only when Desefetivar_Movimento returns True.
            ' The log texts are built while Controlador.Linha still holds the record, before
            ' Apagar_Linha runs.
            If Controlador.Desefetivar_Movimento(0, True) Then

                'Grava um log de exclusão
                Identificador_Log = Controlador.Linha.Ordem & " - Sequência: " & Controlador.Linha.Sequencia

                Descricao_Log = "Desefetivou e apagou o registro: Ordem:" & Controlador.Linha.Ordem & " Número:" & Controlador.Controlador_Saida_Transferencia.Linha.Numero &
                                " Descrição:" & Controlador.Controlador_Saida_Transferencia.Linha.Descricao & " - Sequência: " & Controlador.Linha.Sequencia

                Controlador.Apagar_Linha()

                ' Two logs are written: the screen log through Grava_Log, and a module-level entry
                ' marked Deletado that carries the fuller description with number and description.
                Grava_Log("Desefetivou e Apagou registro: " & Identificador_Log, Funcoes_Util_Dados.Tipo_Log.Exclusao)

                S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Movimento_Transferencia_Filiais, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Deletado, Descricao_Log)

                ' Restarting the checker before Novo means Novo's own pause and restart act on a
                ' running checker, and Novo leaves the screen on a blank record.
                _DChecker.Start()
                Novo()
            End If

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

    End Sub

    Private Sub B_Apagar_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar.Click

        ' The delete is refused unless the current user has Excluir permission for
        ' "Transferencia_Filiais"; the final True argument is passed straight to
        ' Consultar_Seguranca along with B_Apagar.
        If Not Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "Transferencia_Filiais", Classe_Segurancas.Tipo_Funcao.Excluir, B_Apagar, "", True) Then Exit Sub

        'Verifica se existem documentos fiscais emitidos para este movimento
        Try
            ' Throws when fiscal documents were issued for this movement, and the delete then
            ' stops with the message shown.
            Controlador.Validar_Documentos_Fiscais_Emitidos()

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End Try

        ' The confirmation dialog does not block. The answer comes back through Dialogo_Concluido
        ' in ConfirmarApagarRegistro, so this handler ends before the user chooses.
        Dim Resp As New Dialogo(Tela_Raiz, Tela_Em_Si, "Apagar", "Deseja apagar esse registro?",
                                {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                False, "Não", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, Nothing, False, "", True, False)
        AddHandler Resp.Dialogo_Concluido, AddressOf ConfirmarApagarRegistro

    End Sub

    Private Sub ConfirmarApagarRegistro(ByVal d As Dialogo, ByVal args As Dialogo_Concluido_EventArgs)

        ' Choosing "Não" only returns focus to B_Apagar; any other button goes on to delete.
        If d.Botao_Selecionado = "Não" Then
            B_Apagar.Focus()
            Exit Sub
        End If

        Dim Identificador_Log As String
        Dim Descricao_Log As String

        Try

            'Grava um log de exclusão
            Identificador_Log = Controlador.Linha.Ordem & " - Sequência: " & Controlador.Linha.Sequencia

            ' This mirrors the reversal path: the log texts are taken from the current record
            ' before Apagar_Linha, then both logs are written and the screen is reset to a new
            ' record.
            Descricao_Log = "Apagou o registro: Ordem:" & Controlador.Linha.Ordem & " Número:" & Controlador.Controlador_Saida_Transferencia.Linha.Numero &
                            " Descrição:" & Controlador.Controlador_Saida_Transferencia.Linha.Descricao & " - Sequência: " & Controlador.Linha.Sequencia

            Controlador.Apagar_Linha()

            Grava_Log("Apagou registro: " & Identificador_Log, Funcoes_Util_Dados.Tipo_Log.Exclusao)

            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Movimento, S9_Classe_Dados.Util.Log.Enum.Telas.Movimento_Transferencia_Filiais, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Deletado, Descricao_Log)

            _DChecker.Start()
            Novo()
        Catch ex As Falha_Insercao
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Voltar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Falha_Exclusao
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Mensagem_Geral, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Apagar, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub

#End Region

#Region "KeyDown"

    ''' <summary>
    ''' Every key is first marked as handled; only keys that fall to Case Else are passed on, so F1,
    ''' F2, F5, Escape and F11 never reach child controls.
    ''' </summary>
    Private Sub Tela_Transferencia_Entre_Filiais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        'Marca a tecla como pressionada
        e.Handled = True

        Select Case e.Key

            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)

            Case Key.F2 'Iniciar

                ' Because Iniciar is enabled only while there are unsaved changes, F2 does nothing
                ' on a clean screen. Focus is moved to the button before Gravar is called on it.
                If B_Iniciar_Transferencia.IsEnabled Then
                    B_Iniciar_Transferencia.Focus()
                    B_Iniciar_Transferencia.Gravar(False)
                End If

            Case Key.F5

                If B_Novo.IsEnabled Then B_Novo_Click()

            Case Key.Escape 'Sair
                ' Escape goes through Botoes_Controle_Tela.Fechar, so the Antes_Fechar prompts
                ' still apply.
                If Me.IsEnabled Then Botoes_Controle_Tela.Fechar()

            Case Key.F11 'Botão voltar

                If B_Voltar.IsEnabled Then B_Voltar_Click()

            Case Else
                'Somente libera a tecla novamente, caso o usuário não
                e.Handled = False
        End Select

    End Sub

#End Region

#Region " Window - Transferencia Entre Filiais "

    ''' <summary>
    ''' Loaded can fire again when the control is re-attached to the visual tree; the per-instance
    ''' Static flag makes sure the checker is started only on the first Loaded.
    ''' </summary>
    Private Sub Tela_Transferencia_Entre_Filiais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _iniciouDChecker As Boolean = False
        If _iniciouDChecker Then Exit Sub
        _iniciouDChecker = True

        If _DChecker Is Nothing Then Exit Sub
        _DChecker.Start()

    End Sub

#End Region

#End Region

#Region " Relatórios "

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click
        Dim Tela_Relatorios As New Tela_Transferencia_Entre_Filiais_Relatorios()
        ' The reports screen gets this screen as its parent, so it can reach the controller and
        ' the products control from here.
        Tela_Relatorios.Tela_Pai = Me
        Modulo_Animacoes.Exibir_Tela(Tela_Relatorios, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    ''' <summary>
    ''' Evento criado para verificar capturar erros na validação da série(Serial).
    ''' </summary>
    ''' <param name="ex">Exceção a ser tratada</param>
    ''' <remarks></remarks>
    Private Sub Controlador_Movimento_Serie_Linha_Ocorreu_Erro(ex As Exception) Handles _Controlador.Serie_Linha_Ocorreu_Erro

        Dim Nome_Campo As String

        ' A blank-field error named "Série" marks the Serie field and focuses it. A blank-field
        ' error with any other name returns without any message. All other exceptions are shown
        ' with focus on Serie.
        If TypeOf ex Is Campo_Obrigatorio_Branco Then
            Nome_Campo = DirectCast(ex, Campo_Obrigatorio_Branco).Nome_Campo
            If Nome_Campo = "Série" Then
                UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Serie.Mensagem_Erro = ex.Message
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Serie, Nothing, "", TextAlignment.Center, False, True, False)
            End If
            Return
        End If

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Serie, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

    ''' <summary>
    ''' Evento criado para verificar capturar erros na validação do lote(Serial).
    ''' </summary>
    ''' <param name="ex">Exceção a ser tratada</param>
    ''' <remarks></remarks>
    Private Sub Controlador_Movimento_Lote_Linha_Ocorreu_Erro(ex As Exception) Handles _Controlador.Lote_Linha_Ocorreu_Erro

        Dim Nome_Campo As String

        ' Blank-field errors are routed by Nome_Campo: "Lote" marks and focuses the Lote field,
        ' and "Quantidade" marks and focuses Qtde. Other names return silently, and other
        ' exception types are shown with focus on Lote.
        If TypeOf ex Is Campo_Obrigatorio_Branco Then
            Nome_Campo = DirectCast(ex, Campo_Obrigatorio_Branco).Nome_Campo
            If Nome_Campo = "Lote" Then
                UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Lote.Mensagem_Erro = ex.Message
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Lote, Nothing, "", TextAlignment.Center, False, True, False)
            ElseIf Nome_Campo = "Quantidade" Then
                UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Qtde.Mensagem_Erro = ex.Message
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Qtde, Nothing, "", TextAlignment.Center, False, True, False)
            End If
            Return
        End If

        Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, UC_Transferencia_Produtos.UC_Prod_Serv_Cabecalho.Lote, Nothing, "", TextAlignment.Center, False, True, False)

    End Sub

#End Region

#Region " Funcoes "

    ''' <summary>
    ''' Funcao usada para iniciar movimento de uma transferencia nova. 
    ''' </summary>
    ''' <remarks></remarks>
    <DebuggerStepThrough()>
    Private Async Sub Iniciar_Transferencia()

        Try
            ' Pushing the Descricao text into its bound source first means the controller sees
            ' what was typed even if the binding would otherwise update only later, such as when
            ' focus leaves the box.
            _UC_Transferencia_Dados.Descricao.GetBindingExpression(TextBox.TextProperty).UpdateSource()
            ' The transfer starts only when the client search returns True. It then moves to the
            ' Produtos tab and restarts the checker, so the started state becomes the new
            ' baseline.
            Dim Pesquisa As Boolean = Await Controlador.Pesquisar_Cliente_Transferencia(_UC_Transferencia_Dados.Descricao.Text)
            If Pesquisa Then
                Controlador.Iniciar_Transferencia()
                Slider_Menu.Seleciona_UserControl(Of UC_Transferencia_Filiais_Produtos)(Nothing, Nothing)
                _DChecker.Start()
            End If

        Catch ex As Campo_Obrigatorio_Branco
            ' A missing required field is shown with focus on Filial_Para_Busca; focus is then set
            ' again by the Setar_Foco call after the Try, which runs on every path.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, _UC_Transferencia_Dados.Filial_Para_Busca, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                            "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Iniciar_Transferencia, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

        'Chama o setar_foco (TEMPORARIA
        Setar_Foco()

    End Sub

    ''' <summary>
    ''' Esconde / exibe na grid as colunas de Valor(Preço) Unit e Total na tela de Produtos. 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Esconder_Colunas_DataGrid_Produtos()

        ' Columns 4 and 5 of the products grid are treated as the unit price and total columns, so
        ' this code depends on the column order defined for Grid_Produtos.
        If Not Controlador.Controlador_Saida_Transferencia.Linha.Mostrar_Preco Then
            DirectCast(_UC_Transferencia_Produtos.Grid_Produtos, DataGrid).Columns(4).Visibility = Visibility.Collapsed
            DirectCast(_UC_Transferencia_Produtos.Grid_Produtos, DataGrid).Columns(5).Visibility = Visibility.Collapsed
        Else
            DirectCast(_UC_Transferencia_Produtos.Grid_Produtos, DataGrid).Columns(4).Visibility = Visibility.Visible
            DirectCast(_UC_Transferencia_Produtos.Grid_Produtos, DataGrid).Columns(5).Visibility = Visibility.Visible
        End If

    End Sub

    Public Sub Exibir_Espera_Circular()

        ' A new spinner is created each time and shown over Tela_Raiz with a 200 ms animation.
        _Espera_Circular_Transf = New Espera_Circular()
        Modulo_Animacoes.Exibir_Tela(_Espera_Circular_Transf, Tela_Raiz, Tela_Em_Si, True, 200, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Public Sub Ocultar_Espera_Circular(Optional Callback As Animacoes.Opacidade_CallBack = Nothing)

        ' The spinner is hidden with the same 200 ms timing, and the optional callback runs when
        ' the animation finishes. The field is then cleared, so a later Exibir creates a fresh
        ' spinner.
        Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Transf, 200, 0, True, Callback, False, Nothing)
        _Espera_Circular_Transf = Nothing

    End Sub

    Public Sub Habilita_Menus_Slider(ByVal Habilita As Boolean)

        ' Only slider item 1 is switched on or off; item 0, the Dados tab, always stays enabled.
        Slider_Menu.Items(1).IsEnabled = Habilita

    End Sub

    ''' <summary>
    ''' Valida o campo [Origem] e [Destino] e ]efetvia a transferencia.
    ''' </summary>
    ''' <remarks></remarks>

    <DebuggerStepThrough>
    Private Async Sub Efetivar_Transferencia()

        Try
            ' The same client search as Iniciar is repeated with the current Descricao text. Both
            ' validations throw on failure, and a successful Efetivar_Movimento resets the screen
            ' through Novo with code 0.
            Dim Pesquisa As Boolean = Await Controlador.Pesquisar_Cliente_Transferencia(_UC_Transferencia_Dados.Descricao.Text)
            If Pesquisa Then
                Controlador.Validar_Movimento_Incompleto()
                Controlador.Validar_Efetivar_Transferencia()
                If Controlador.Efetivar_Movimento() Then Novo(Novo_Codigo:=0)
            End If

        Catch ex As Campo_Obrigatorio_Branco
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Efetivar_Transferencia, Nothing, "", TextAlignment.Center, False, True, False)

        Catch ex As Exception
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Definir_Automaticamente, Nothing, B_Efetivar_Transferencia, Nothing, "", TextAlignment.Center, False, True, False)

        End Try

        'Chama o setar_foco (TEMPORARIA
        Setar_Foco()

    End Sub

    Public Sub Grava_Log(ByVal Descricao As String, ByVal Tipo As Funcoes_Util_Dados.Tipo_Log)
        ' Each entry is tied to the Movimento module, to this screen's Tela_Enum, to the current
        ' record's Ordem and to the branch of the current environment.
        Funcoes_Util_Dados.Gravar_Log(Funcoes_Util_Dados.Modulo_Log.Movimento, Tela_Enum, Tipo, Funcoes_Util_Dados.Nivel_Log.Descricao, Descricao, Controlador.Linha.Ordem,
                                      0, "", Ambiente.Filial_Atual.Instancia.Ordem, 0, False)
    End Sub

#End Region

End Class
