' A WPF user control asks the user to choose one or two technicians and tells the caller whether
' the choice was confirmed. Callers await the shared Processar_Tecnicos, which builds the control,
' shows it through Modulo_Animacoes and gets back a task that the confirm or back button
' completes. Each magnifier click records in _Selecao which slot is being filled and opens an
' employee search limited to technicians. The search's Terminou_Pesquisa handler then writes the
' chosen employee into the matching detail object. The nested controller is the DataContext and
' checks the required slots before a confirmation can complete the task.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows.Controls.Primitives
Imports S9_Ambiente
Imports S9_Funcoes
Imports JaltaRioControls
Public Class UC_Movimento_Informar_Novos_Tecnicos

#Region "Atributos"

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler attaches automatically. Each new
    ''' assignment in Abrir_Pesquisar_Tecnico moves the handler to the newest search.
    ''' </summary>
    Private WithEvents _Pesquisa_Tecnico As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    ''' <summary>
    ''' Tells the search result handler which slot to fill. Each magnifier click sets it before its
    ''' search opens.
    ''' </summary>
    Private _Selecao As Tecnico_Selecionado = Tecnico_Selecionado.Tecnico1
    Private _Controlador As Classe_Informar_Novos_Tecnicos
    ''' <summary>
    ''' Created in Exibir and completed by Confirmar with True or by Voltar_Sem_Confirmar with
    ''' False. The caller's await stays pending until one of these runs.
    ''' </summary>
    Private _Task As TaskCompletionSource(Of Boolean) = Nothing
    ''' <summary>
    ''' Used as the host for the error dialog and the employee search.
    ''' </summary>
    Private _Container_Raiz As Grid
    Private _Container_Desabilitar As Grid

#End Region 'Atributos

#Region "Construtores"

    ''' <summary>
    ''' Private, so instances are only made through Processar_Tecnicos, which also calls Exibir and
    ''' so creates _Task.
    ''' </summary>
    Private Sub New(Container_Raiz As Grid, Container_Desabilitar As Grid, Detalhe_Tecnico1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv), Detalhe_Tecnico2 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv), Obrigar_Tecnico2 As Boolean)

        InitializeComponent()

        'Armazena as referências para futura manipulação da tela
        _Container_Raiz = Container_Raiz
        _Container_Desabilitar = Container_Desabilitar

        'Construindo a classe controladora
        _Controlador = New Classe_Informar_Novos_Tecnicos(Detalhe_Tecnico1, Detalhe_Tecnico2, Obrigar_Tecnico2)

        ' Only marks the field in the UI. Validar_Tecnicos enforces the same flag when the user
        ' confirms.
        If Obrigar_Tecnico2 Then
            Busca_Tecnico2.Requerido = True
        End If

        'Load dos componentes
        Me.DataContext = _Controlador

    End Sub

#End Region 'Construtores

#Region "Metodos"

    'Função de Transição de tela usando apos esta já pronta, usado Async e await um syntax mais simples
    Public Shared Async Function Processar_Tecnicos(Tela_Raiz As Grid, Tela_Em_Si As Grid, Detalhe_Tecnico1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv), Detalhe_Tecnico2 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv), Obrigar_Tecnico2 As Boolean) As Task(Of Boolean)

        ' Tela_Em_Si is passed as Container_Desabilitar, the container given to error dialogs.
        Dim Tela As New UC_Movimento_Informar_Novos_Tecnicos(Tela_Raiz, Tela_Em_Si, Detalhe_Tecnico1, Detalhe_Tecnico2, Obrigar_Tecnico2)

        ' Yields True after a confirmation that passes validation, or False when the user goes
        ' back.
        Return Await Tela.Exibir(Tela_Raiz, Tela_Em_Si)

    End Function

    ''' <summary>
    ''' Returns the pending task right away. The user's later button click completes it.
    ''' </summary>
    Private Function Exibir(Tela_Raiz As Grid, Tela_Em_Si As Grid) As Task(Of Boolean)
        _Task = New TaskCompletionSource(Of Boolean)()
        ' The lambda moves keyboard focus to the first focusable control once the screen is shown.
        Modulo_Animacoes.Exibir_Tela(Me, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Me.MoveFocus(New System.Windows.Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next)), Nothing, True, Nothing)
        Return _Task.Task
    End Function

    ''' <summary>
    ''' A cancelled search, or one that returns Nothing, leaves both slots unchanged.
    ''' </summary>
    Private Sub _Pesquisa_Tecnico_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Tecnico.Terminou_Pesquisa

        If Not Cancelado Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            Select Case _Selecao
                Case Tecnico_Selecionado.Tecnico1
                    ' Ordem goes into Valor_Salvar, which is the value Validar_Tecnicos checks.
                    ' Codigo and Apelido fill the key and the detail shown to the user.
                    _Controlador.Detalhe_Tecnico1.Desabilita_Buscas = True
                    _Controlador.Detalhe_Tecnico1.Valor_Salvar = Entidade_Selecionada.Ordem
                    _Controlador.Detalhe_Tecnico1.Valor_Chave = Entidade_Selecionada.Codigo
                    _Controlador.Detalhe_Tecnico1.Valor_Detalhe = Entidade_Selecionada.Apelido
                    _Controlador.Detalhe_Tecnico1.Desabilita_Buscas = False

                Case Tecnico_Selecionado.Tecnico2
                    _Controlador.Detalhe_Tecnico2.Desabilita_Buscas = True
                    _Controlador.Detalhe_Tecnico2.Valor_Salvar = Entidade_Selecionada.Ordem
                    _Controlador.Detalhe_Tecnico2.Valor_Chave = Entidade_Selecionada.Codigo
                    _Controlador.Detalhe_Tecnico2.Valor_Detalhe = Entidade_Selecionada.Apelido
                    _Controlador.Detalhe_Tecnico2.Desabilita_Buscas = False

            End Select

        End If

    End Sub

    Private Sub Button_Confirmar_Valor_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Confirmar_Valor.Click
        Confirmar()
    End Sub

    ''' <summary>
    ''' If validation throws, _Task is left pending, so the screen stays open for correction and the
    ''' error is shown over the stored containers.
    ''' </summary>
    Private Async Sub Confirmar()

        Try

            _Controlador.Validar_Tecnicos()

            ' Reached only when both checks in Validar_Tecnicos pass.
            _Task.SetResult(True)

        Catch ex As Exception
            Dialogo.Exibir_Erro(ex, _Container_Raiz, _Container_Desabilitar)
        End Try

    End Sub

    Private Sub Button_Voltar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles Button_Voltar.Click
        Voltar_Sem_Confirmar()
    End Sub
    Private Async Sub Voltar_Sem_Confirmar()

        ' Completes with False without validating, so the caller can tell that the user left
        ' without confirming.
        _Task.SetResult(False)

    End Sub

    Private Sub UC_Movimento_Informar_Novos_Tecnicos_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Puts focus on the first focusable control as soon as the control loads.
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next))
    End Sub

#End Region 'Metodos

#Region "Eventos"

    Private Sub Busca_Tecnico1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Tecnico1.Clicou_Lupa

        'Armazena a opção selecionada
        _Selecao = Tecnico_Selecionado.Tecnico1

        ' On success, focus moves on to the second technician field. On cancel, it returns to this
        ' field. The field's current text is used as the search filter.
        Abrir_Pesquisar_Tecnico(Busca_Tecnico2, Busca_Tecnico1, Busca_Tecnico1.Text)


    End Sub

    Private Sub Busca_Tecnico2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Busca_Tecnico2.Clicou_Lupa

        'Armazena a opção selecionada
        _Selecao = Tecnico_Selecionado.Tecnico2

        ' After the second technician is chosen, focus goes to the confirm button, since that is
        ' the next step.
        Abrir_Pesquisar_Tecnico(Button_Confirmar_Valor, Busca_Tecnico2, Busca_Tecnico2.Text)


    End Sub

    ''' <summary>
    ''' Builds a new search on every call, so filter settings and the template handler never carry
    ''' over from an earlier search.
    ''' </summary>
    Private Sub Abrir_Pesquisar_Tecnico(Retorno_Foco As Control, Retorno_Foco_Cancelamento As Control, Texto_Filtro As String)

        'Cria a pesquisa
        _Pesquisa_Tecnico = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca",
                                                                                                                                         {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                                                                         "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento",
                                                                                                                                         "Nome",
                                                                                                                                         New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                         Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                                         Ambiente.Versao_Shop.Todas,
                                                                                                                                         New Classe_Funcionarios(True, False),
                                                                                                                                         Nothing, Nothing, "", Nothing)

        ' Clears the filter, then allows only technicians by setting Tecnico to True and Vendedor
        ' and Vendedor_Tecnico to False.
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Funcionarios(False)
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Limpar_Propriedades()
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Tecnico = True
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Vendedor = False
        _Pesquisa_Tecnico.Controlador.Controlador_Filtro.Vendedor_Tecnico = False
        ' Photos are searched only while the full template is active. For example, switching to
        ' Busca_Media_Funcionarios sets Pesquisar_Fotos to False.
        AddHandler _Pesquisa_Tecnico.Alterou_Template, Sub(send, Nome_Template)
                                                         _Pesquisa_Tecnico.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                     End Sub

        'Ativa a pesquisa
        _Pesquisa_Tecnico.Abrir_Selecao(Me._Container_Raiz, Tela_Em_Si_Informar_Novos_Tecnicos, Retorno_Foco, Texto_Filtro, New Thickness(30, 25, 30, 25), Retorno_Foco_Cancelamento, False, True, True, True, True)

    End Sub

#End Region 'Eventos

#Region "Classe Controladora"

    ''' <summary>
    ''' Holds the two detail objects the caller passed in and the rule for whether a second
    ''' technician is required. Because the caller supplies these objects, values written here reach
    ''' the caller.
    ''' </summary>
    Private Class Classe_Informar_Novos_Tecnicos

        Inherits JaltaRio_Classe_Dados.BindableBase

        Private _Obrigar_Tecnico2 As Boolean
        Private _Detalhe_Tecnico1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv) = Nothing

        Public ReadOnly Property Detalhe_Tecnico1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv)
            Get
                Return _Detalhe_Tecnico1
            End Get
        End Property

        Private _Detalhe_Tecnico2 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv) = Nothing

        Public ReadOnly Property Detalhe_Tecnico2 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv)
            Get
                Return _Detalhe_Tecnico2
            End Get
        End Property

        ''' <summary>
        ''' An empty slot is either a Valor_Salvar of Nothing or one equal to 0. For example, when
        ''' Obrigar_Tecnico2 is False, Técnico 1 filled and Técnico 2 at 0 passes, while Técnico 1
        ''' at Nothing throws for Técnico 1.
        ''' </summary>
        Public Sub Validar_Tecnicos()
            'Tecnico 1 Nao esta preenchido
            If Detalhe_Tecnico1.Valor_Salvar Is Nothing OrElse Detalhe_Tecnico1.Valor_Salvar = 0 Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Técnico 1")
            End If

            ' Técnico 2 is checked only when the caller required it. Técnico 1 is always checked
            ' first.
            If _Obrigar_Tecnico2 Then
                If Detalhe_Tecnico2.Valor_Salvar Is Nothing OrElse Detalhe_Tecnico2.Valor_Salvar = 0 Then
                    Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Técnico 2")
                End If
            End If
        End Sub

        Sub New(Detalhe_Tecnico1 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv), Detalhe_Tecnico2 As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of Funcionarios, View_Movimento_Prod_Serv), Obrigar_Tecnico2 As Boolean)
            _Detalhe_Tecnico1 = Detalhe_Tecnico1
            _Detalhe_Tecnico2 = Detalhe_Tecnico2
            _Obrigar_Tecnico2 = Obrigar_Tecnico2
        End Sub

    End Class

#End Region 'Classe Controlador

#Region "Enum"

    ''' <summary>
    ''' Identifies the slot that the current search will fill.
    ''' </summary>
    Private Enum Tecnico_Selecionado

        Tecnico1

        Tecnico2

    End Enum


#End Region 'Enum

End Class
