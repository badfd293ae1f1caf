Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls.FuncoesIOC
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Enumeradores
Imports S9_Classes
Imports S9_Excecao.Excecoes.Conversao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Filtro_Listas
Imports S9_Utilitarios_Dados

''' <summary>
''' Descrição - Tela que gerencia o Relatório de Comissões por Venda;
''' </summary>
Partial Public Class Tela_Rel_Comissoes_Por_Venda
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades Privadas"

    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Objeto que mostra tela de espera
    ''' </summary>
    Private Tela_Espera As New Espera_Circular

    ''' <summary>
    ''' Objeto com propriedades que variam de equipamento para equipamento
    ''' </summary>
    Dim Tempo As Decimal = 100

    ''' <summary>
    ''' Objeto que realiza a pesquisa do Funcionário
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

    ''' <summary>
    ''' Objeto com os filiais quando selecionado apenas os filiais existentes para as várias Empresas
    ''' </summary>
    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)

#End Region

#Region "Construtores"
    Private WithEvents _Controlador As Classe_Comissoes_Por_Venda_Relatorio

    ''' <summary>
    ''' Controlador de própriedades e métodos de Classe
    ''' </summary>
    Public ReadOnly Property Controlador() As Classe_Comissoes_Por_Venda_Relatorio
        Get
            ' Assigning the WithEvents field also attaches the Handles
            ' _Controlador.Pesquisa_Concluida handler, so the controller must be created
            ' through this property, not by a separate New elsewhere.
            If Me._Controlador Is Nothing Then Me._Controlador = New Classe_Comissoes_Por_Venda_Relatorio
            Return Me._Controlador
        End Get
    End Property

    ''' <summary>
    ''' Assigning DataContext reads Controlador, which creates the controller. The XAML bindings
    ''' rely on it being present from construction onward.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        Me.InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        'Define o Controlador para a origem do DataContext da tela. Isto será o responsável por carregar todos os objetos necessários.
        DataContext = Controlador

    End Sub
#End Region

#Region "Eventos"

    Private Sub Tela_Rel_Comissoes_Resumo_Vendedor_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' The event is marked handled up front and reset only in Case Else. P and Escape
        ' therefore stop bubbling even when nothing runs, for example P without Ctrl.
        e.Handled = True

        ' This is a bitmask test, so Ctrl+Shift+P or Ctrl+Alt+P also count as Ctrl+P.
        Dim Control As Boolean = (System.Windows.Input.Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Input.Key.P

                ' The shortcut checks IsEnabled so it cannot print while the button itself
                ' would not.
                If Control Then If BtnImprimir.IsEnabled Then BtnImprimir_Click()

            Case Input.Key.Escape
                ' Escape closes the screen through the header control, the same path as its
                ' close button.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub Tela_Rel_Comissoes_Resumo_Vendedor_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' Static locals in an instance method are kept per instance, so this body runs only on
        ' the first Loaded of each screen. Loaded can fire again when the control is put back
        ' into a visual tree, and the filial, focus and Inicializacao must not be reset then.
        Static JaExecutado As Boolean = False
        If JaExecutado Then Exit Sub
        JaExecutado = True

        ' This reads the _Controlador field directly, which is non-Nothing only because the
        ' constructor already read Controlador. Any earlier access to the field would find
        ' Nothing.
        _Controlador.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem

        ' Focus is placed on the filial before Inicializacao runs.
        Text_Filial.Focus()

        Controlador.Inicializacao()


    End Sub

#Region "Botões"

    ''' <summary>
    ''' Chama rotina que gera o Relatório de Comissões por Venda;
    ''' </summary>
    Private Sub BtnImprimir_Click() Handles BtnImprimir.Click

        ' This is the default target for the message. The validation catches replace it with
        ' the field that failed, so the message points at that field.
        Dim _Botao_Responsavel As Object = BtnImprimir

        ' Field errors from the previous attempt are cleared before validating again.
        ' Otherwise an old error would stay on a field that is now valid.
        Limpa_Mensagens_Erro(Me)

        Try
            'Apresentando a Espera Circular. É utlizado um controlador criado em XAML que apresenta esta propriedade.
            Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si)

            ' The waiting screen stays visible on success. _Controlador_Pesquisa_Concluida
            ' hides it after the report is opened.
            Controlador.Pesquisar()
            Dim msgLog As String = "Imprimiu relatório"
            ' The log entry is written whenever Pesquisar returns without throwing, even if
            ' Pesquisa_Concluida later reports an exception.
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Relatorio, S9_Classe_Dados.Util.Log.[Enum].Telas.Relatorio_Vendas_por_Comissionado, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, msgLog)


        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' The exception is matched by literal field name. Any other name keeps BtnImprimir
            ' as the target and still shows the message.
            Select Case ex.Nome_Campo
                Case "Filial"
                    _Botao_Responsavel = Text_Filial
                    'Apresenta mensagem criando o erro no campo.
                    Text_Filial.Mensagem_Erro = ex.Message

                Case "Data Inicial"
                    _Botao_Responsavel = Data_Inicio
                    'Apresenta mensagem criando o erro no campo.
                    Data_Inicio.Mensagem_Erro = ex.Message

                Case "Data Final"
                    _Botao_Responsavel = Data_Fim
                    'Apresenta mensagem criando o erro no campo.
                    Data_Fim.Mensagem_Erro = ex.Message

            End Select

            'Exibe Mensagem.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, callback:=Sub()

                                                                     'Exibe Mensagem de Validação
                                                                     Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Objeto_Responsavel:=_Botao_Responsavel)

                                                                 End Sub, Fundo_Logo:=False)
        Catch ex As S9_Excecao.Excecoes.Validacao.Campo_Incorreto
            ' Only "Filial Acesso" is mapped here, and it is shown on Text_Filial.
            Select Case ex.Nome_Campo
                Case "Filial Acesso"
                    _Botao_Responsavel = Text_Filial
                    'Apresenta mensagem criando o erro no campo.
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select

            ' The waiting screen is hidden and the validation message
            ' is shown anchored to the responsible field.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, callback:=Sub()

                                                                     'Exibe Mensagem de Validação
                                                                     Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Objeto_Responsavel:=_Botao_Responsavel)

                                                                 End Sub, Fundo_Logo:=False)


        Catch ex As Exception

            'Exibindo mensagem de erro.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, callback:=Sub() Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Objeto_Responsavel:=_Botao_Responsavel), Fundo_Logo:=False)

        End Try

    End Sub
#End Region

#Region "Busca Comissionados"

    Private Sub Text_Comissionado_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Comissionado.Clicou_Lupa

        Dim Filtro_Cli_For As New CustomerSupplierSearchFilterView
        ' The filter's save and clear buttons are hidden because the filter is fixed in code
        ' below.
        Filtro_Cli_For.B_Gravar.Visibility = Windows.Visibility.Hidden
        Filtro_Cli_For.B_Limpar.Visibility = Windows.Visibility.Hidden

        ' A new search screen is built on every click. Reassigning the WithEvents field moves
        ' the Terminou_Pesquisa handler to the new instance and detaches it from the previous
        ' one.
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For) _
            ("Clientes e Fornecedores - Busca",
             {"Busca_Simples_CliFor",
              "Busca_Media_CliFor",
              "Busca_Completa_CliFor"},
             "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Filtro_Cli_For, Nothing, Nothing, False, False, Nothing, "",
             "Últimos Acessados", Nothing, True, Nothing, False,
             Ambiente.Versao_Shop.MULT, New Classe_Cli_For(False, False), Nothing, Nothing, "",
             Nothing)

        ' Photos are searched only while the full layout "Busca_Completa_CliFor" is active.
        ' The handler is added to each new instance.
        AddHandler _Pesquisa_Cli_For.Alterou_Template, Sub(send, Nome_Template)
                                                           _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                       End Sub

        ' The same rule is applied once for the starting layout, before any template change.
        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = _Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor"

        With _Pesquisa_Cli_For.Controlador.Controlador_Filtro
            ' Filter properties are cleared first, so any flag not set below keeps its cleared
            ' value, not one left from a previous search.
            .Limpar_Propriedades()

            'Tipo_Cliente
            .Tipo_Cliente = False
            .Tipo_Comissionado = True


            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False

            'Todos Ativo
            .Todos_Ativo_Inativo = False
            .Ativo = True

        End With

        ' These minimums are also the targets of the resize animations below, at 500 × 900.
        _Pesquisa_Cli_For.MinHeight = 500
        _Pesquisa_Cli_For.MinWidth = 900

        ' Height and width are animated at the same time, each over Tempo (100). The search
        ' screen opens only from the width callback.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me._Pesquisa_Cli_For.MinHeight, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                               'Liberar a Altura Máxima do Formulário Busca quando este atingir a Altura Mínima definida
                                                                                                                               Me.Height = Me._Pesquisa_Cli_For.MinHeight

                                                                                                                               ' The host window is resized only when the screen
                                                                                                                               ' sits in a JaltaRioJanela_Host. Otherwise just the
                                                                                                                               ' control changes size.
                                                                                                                               If TypeOf (Janela_Responsavel) Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                   'Liberar a Largura Máxima do Formulário de Cliente e Fornecedor quando este atingir a Largura Mínima definida
                                                                                                                                   Janela_Responsavel.Width = Me._Pesquisa_Cli_For.MinWidth
                                                                                                                               End If

                                                                                                                           End Sub)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me._Pesquisa_Cli_For.MinWidth, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                              'Liberar a Largura Máxima do Formulário Busca quando este atingir a Largura Mínima definida
                                                                                                                              Me._Pesquisa_Cli_For.Opacity = 0

                                                                                                                              ' The search screen starts at Opacity 0 and is
                                                                                                                              ' opened here, so Modulo_Animacoes.Exibir on the
                                                                                                                              ' next line can bring it in without a flash. When
                                                                                                                              ' the search ends, focus goes to Text_Comissionado.
                                                                                                                              _Pesquisa_Cli_For.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicio, Padding_Raiz:=New Thickness(30, 50, 30, 50), Retorno_Foco_Cancelamento:=Text_Comissionado, Permite_Selecao_Multipla:=False, Mostrar_Chanfro:=True, Focar_Buscar:=True, Permite_Arrastar:=True)

                                                                                                                              JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cli_For, Tempo)

                                                                                                                              'Liberar a Largura Máxima do Formulário Busca quando este atingir a Largura Mínima definida
                                                                                                                              Me.Width = Me._Pesquisa_Cli_For.MinWidth

                                                                                                                              If TypeOf (Janela_Responsavel) Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                  'Liberar a Altura Máxima do Formulário de Cliente e Fornecedor quando este atingir a Altura Mínima definida
                                                                                                                                  Janela_Responsavel.Height = Me._Pesquisa_Cli_For.MinHeight
                                                                                                                              End If

                                                                                                                          End Sub)

    End Sub

    ''' <summary>
    ''' Esta Subrotina cuida do término da pesquisa de Comissionados.
    ''' Caso não seja cancelada, atribui o Comissionado selecionado ao filtro do relatório.
    ''' </summary>
    Private Sub _Pesquisa_Cli_For_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        ' The screen shrinks back to the Tela_Raiz minimums before Cancelado is checked, so it
        ' also shrinks when the search is cancelled.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                     Me.Height = Me.Tela_Raiz.MinHeight

                                                                                                                 End Sub, Liberar_Altura_Largura:=True)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                    Me.Width = Me.Tela_Raiz.MinWidth

                                                                                                                End Sub, Liberar_Altura_Largura:=True)

        'Se o editor foi cancelado, não faz nada.        
        If Cancelado Then Return


        ' The comissionado gets only Valor_Salvar set from Ordem. Unlike the vendedor,
        ' Valor_Chave and Valor_Detalhe are not filled here.
        _Controlador.Detalhe_Comissionado.Valor_Salvar = Entidade_Selecionada.Ordem

    End Sub

#End Region

#Region "Busca Vendedor"
    Private Sub Vendedor_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa

        'Cria uma nova instância da classe 
        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios) _
            ("Funcionários - Busca",
             {"Busca_Simples_Funcionarios",
              "Busca_Media_Funcionarios",
              "Busca_Completa_Funcionarios"},
             "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "",
             "Últimos Acessados", Nothing, True, Nothing, False,
             Ambiente.Versao_Shop.MULT, New Classe_Funcionarios(False, False), Nothing, Nothing, "",
             Nothing)

        AddHandler _Pesquisa_Funcionarios.Alterou_Template, Sub(send, Nome_Template)
                                                                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
                                                            End Sub


        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            ' Only sellers are listed: both combined filters are off and Vendedor is on, with
            ' three records per page.
            .Todos_Vendedor_Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Registros_Pagina = 3
        End With

        'Define o tamanho inicial para apresentar o formulário
        _Pesquisa_Funcionarios.MinHeight = 400
        ' The search is opened at 400 × 900, smaller in height than the Cli_For search at 500
        ' × 900.
        _Pesquisa_Funcionarios.MinWidth = 900

        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me._Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                                   'Liberar a Altura Máxima do Formulário Busca quando este atingir a Altura Mínima definida
                                                                                                                                   Me.Height = Me._Pesquisa_Funcionarios.MinHeight

                                                                                                                                   If TypeOf (Janela_Responsavel) Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                       'Liberar a Largura Máxima do Formulário de Cliente e Fornecedor quando este atingir a Largura Mínima definida
                                                                                                                                       Janela_Responsavel.Width = Me._Pesquisa_Funcionarios.MinWidth
                                                                                                                                   End If

                                                                                                                               End Sub)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me._Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                                  'Liberar a Largura Máxima do Formulário Busca quando este atingir a Largura Mínima definida
                                                                                                                                  Me._Pesquisa_Funcionarios.Opacity = 0

                                                                                                                                  ' The side margins are 10 here, against 30 for the
                                                                                                                                  ' Cli_For search. Focus returns to Text_Vendedor.
                                                                                                                                  _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicio, Padding_Raiz:=New Thickness(10, 50, 10, 50), Retorno_Foco_Cancelamento:=Text_Vendedor, Permite_Selecao_Multipla:=False, Mostrar_Chanfro:=True, Focar_Buscar:=True, Permite_Arrastar:=True)

                                                                                                                                  JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Funcionarios, Tempo)

                                                                                                                                  'Liberar a Largura Máxima do Formulário Busca quando este atingir a Largura Mínima definida
                                                                                                                                  Me.Width = Me._Pesquisa_Funcionarios.MinWidth

                                                                                                                                  If TypeOf (Janela_Responsavel) Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                                      'Liberar a Altura Máxima do Formulário de Cliente e Fornecedor quando este atingir a Altura Mínima definida
                                                                                                                                      Janela_Responsavel.Height = Me._Pesquisa_Funcionarios.MinHeight
                                                                                                                                  End If

                                                                                                                              End Sub)


    End Sub

    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As S9_Classe_Dados.Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        Dim Parent As Window = Me.Janela_Responsavel

        ' This shrinks back before the Cancelado and Nothing checks, so the size is restored
        ' on every outcome.
        Modulo_Animacoes.Animar_Altura(Me, Me.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                     Me.Height = Me.Tela_Raiz.MinHeight

                                                                                                                 End Sub, Liberar_Altura_Largura:=True)

        Modulo_Animacoes.Animar_Largura(Me, Me.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, Tempo, 0, Callback:=Sub()

                                                                                                                    Me.Width = Me.Tela_Raiz.MinWidth

                                                                                                                End Sub, Liberar_Altura_Largura:=True)

        'Se o Editor não foi cancelado prosegue.
        If Cancelado Then Exit Sub

        'se foi efetuada uma pesquisa carrega no objeto de controle a Entidade Selecionada
        If Entidade_Selecionada Is Nothing Then Exit Sub

        ' The three values are written with Desabilita_Buscas set to True and set back to
        ' False afterwards. Keep any new assignment to Detalhe_Vendedor between these two
        ' lines.
        _Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
        ' Valor_Salvar takes Ordem while Valor_Chave takes Codigo, which is the field named in
        ' the text box's Campo_Relacionado_Tabela_Detalhe.
        _Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
        _Controlador.Detalhe_Vendedor.Desabilita_Buscas = False


    End Sub
#End Region

#Region "Busca Filial"

    ''' <summary>
    ''' Quando o usuário clicou sobre o botão de pesquisa de Filial, mostra a Tela_Busca para pesquisa.
    ''' </summary>
    Private Sub Filial_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' The filial search is run by Detalhe_Filial itself, so this screen has no
        ' Terminou_Pesquisa handler for filiais. The text already typed in Text_Filial is
        ' passed in.
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, _
                                             Tela_Em_Si, _
                                             "Filiais - Busca", _
                                             Text_Vendedor, _
                                             Nothing, _
                                             Text_Filial.Text, _
                                             Nothing, _
                                             Nothing, _
                                             Nothing, _
                                             "", _
                                             Nothing, _
                                             Nothing, _
                                             New Thickness(10, 50, 10, 50), _
                                             Text_Filial, _
                                             False, _
                                             False, _
                                             Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, _
                                             Nothing, _
                                             0, _
                                             False, _
                                             True, _
                                             True, _
                                             "")

    End Sub

#End Region

#End Region

#Region "Métodos"

    ''' <summary>
    ''' Chama rotina de criação do Relatório de Comissões por Venda
    ''' </summary>
    Private Sub _Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles _Controlador.Pesquisa_Concluida

        ' The event is marked handled so the controller's own handling does not also act on
        ' it.
        e.Handled = True

        If e.Exception IsNot Nothing Then

            ' On failure the waiting screen is hidden and the error is shown anchored to
            ' BtnImprimir. The report is not opened.
            Ocultar_Tela(Tela_Espera, callback:=Sub() Exibir(Tela_Raiz, Tela_Em_Si, "Erro", e.Exception.Message, Objeto_Responsavel:=BtnImprimir))

            Exit Sub
        End If

        ' This is set before Abrir_Relatorio so that focus comes back to Imprimir when the
        ' report is closed.
        Relatorio.Retorno_Foco = BtnImprimir

        Controlador.Abrir_Relatorio()

        ' The waiting screen is hidden only after Abrir_Relatorio returns.
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera)

    End Sub

#End Region


End Class
