' Drives a docked WPF screen that collects filters for an estimate-statistics report and prints
' it. Its fields are bound to a Classe_Estatistica_Orcamento_Relatorio controller, set as
' DataContext, and the magnifier buttons for branch, client class and seller put the chosen record
' into that controller's detail objects. Printing, by button or Ctrl+P, shows a wait screen, calls
' Controlador.Pesquisar and writes a log entry. Validation exceptions mark the offending field and
' show a dialog once the wait screen is hidden. When the controller raises Pesquisa_Concluida, the
' wait screen is hidden again and either an error dialog or the report is opened.
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Controls

Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados.Util.Log

''' <summary>
''' Interaction logic for Tela_Rel_Estatistica_Orcamentos.xaml
''' </summary>
Partial Public Class Tela_Rel_Estatistica_Orcamentos : Inherits JaltaRioTela_Acoplavel

    Dim Tela_Espera_Circular As Espera_Circular 'Variavel que armazena a tela de processamento, para podermos registrar os eventos que queremos
    Dim Tempo As Decimal = 100 'Variável com o tempo, que será atribuido à animação de mostrar/esconder tela.

#Region "Parte Navio"
    Dim _Buscando_Codigo As Boolean

#Region "Pesquisa Funcionarios"

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below stays attached even though a new
    ''' search window is assigned on every magnifier click.
    ''' </summary>
    Private WithEvents _Pesquisa_Vendedores As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)


    Private Sub Text_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa
        ' A fresh search window is built on each click, offering three templates named as simple,
        ' medium and complete layouts, sorted by Nome.
        _Pesquisa_Vendedores = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca", New String() {"Busca_Simples_Funcionarios",
                                                                                                                                                            "Busca_Media_Funcionarios",
                                                                                                                                                            "Busca_Completa_Funcionarios"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                                            Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False,
                                                                                                                                                            Ambiente.Versao_Shop.Padrao, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)
        AddHandler _Pesquisa_Vendedores.Alterou_Template, Sub(send, Nome_Template)
                                                              ' Photos are searched only while the complete
                                                              ' template is active; switching back to the simple
                                                              ' or medium one turns them off again.
                                                              _Pesquisa_Vendedores.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")
                                                          End Sub

        ' Restricts the search to plain sellers, excluding technicians and seller-technicians, and
        ' pages the results three records at a time.
        With _Pesquisa_Vendedores.Controlador.Controlador_Filtro
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Todos_Vendedor_Tecnico = False
            .Registros_Pagina = 3
        End With

        ' The window starts fully transparent before it is opened. The text already typed in
        ' Text_Vendedor is passed to Abrir_Selecao as its starting search text.
        _Pesquisa_Vendedores.Opacity = 0
        _Pesquisa_Vendedores.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Text_Vendedor, Text_Vendedor.Text, New Thickness(10, 50, 10, 50), Text_Vendedor, False, True, True, True, True)
        _Pesquisa_Vendedores.Exibir(100, 0, Nothing, True)

    End Sub

    Private Sub Text_Classe_Cliente_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe_Cliente.Clicou_Lupa

        ' The lambda keeps only client classes whose Codigo is greater than zero, so a record with
        ' code 0 is never offered.
        Controlador.Detalhe_Classe_Cliente.Selecionar(Tela_Raiz, Tela_Em_Si, "Classe de Clientes/Fornecedor - Busca", Text_Vendedor, Nothing, Text_Classe_Cliente.Text, Function(F) F.Codigo > 0, Nothing,
                                                      Nothing, "", Nothing, Nothing, New Thickness, Text_Classe_Cliente, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Nothing changes when the search is cancelled or closes with no entity selected.
    ''' </summary>
    Private Sub _Pesquisa_Vendedores_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedores.Terminou_Pesquisa
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Searches stay disabled while the three values are copied and are enabled again
            ' afterwards. Ordem is stored as the value to save, Codigo as the key and Apelido as
            ' the text shown.
            Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
            Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
            Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
            Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
            Controlador.Detalhe_Vendedor.Desabilita_Buscas = False
        End If
    End Sub

#End Region

#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Holds every report filter and runs the search. Its Pesquisa_Concluida event is handled
    ''' further down to finish the print flow.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Estatistica_Orcamento_Relatorio


#End Region

    ''' <summary>
    ''' This same instance is shown by the print handler and hidden by every error path and by the
    ''' completion handler.
    ''' </summary>
    Dim Tela_Espera As New Espera_Circular

    Public Sub New()
        InitializeComponent()
        ' Binds the XAML fields to the controller's properties.
        DataContext = Controlador
    End Sub

    Private Sub Tela_Rel_Estatistica_Orcamento_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' The Static flag persists across Loaded events, so focus goes to Text_Filial only the
        ' first time the screen loads and later loads do nothing.
        Static Calculando As Boolean = False

        If Calculando Then Exit Sub
        Calculando = True

        Text_Filial.Focus()
    End Sub

    'Cancela o duplo clique dos botões da tela para não abrir o zoom
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

    Private Sub Tela_Rel_Estatistica_Orcamento_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys start as handled and are released only when they don't match. For example, a plain
        ' P reaches the focused field, while Ctrl+P prints only if btnImprimir is enabled.
        e.Handled = True
        Dim _Control As Boolean = ((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control)

        Select Case e.Key
            Case System.Windows.Input.Key.P
                If _Control Then
                    If btnImprimir.IsEnabled Then Call btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape closes the screen only while printing is enabled, and it stays handled
                ' even when nothing happens.
                If btnImprimir.IsEnabled Then Call Botoes_Controle_Tela.Fechar()
            Case Else

                e.Handled = False
        End Select

    End Sub

    ''' <summary>
    ''' Having no parameters lets the KeyDown handler call this method directly for Ctrl+P.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim Ctrl_Focus As Control = Nothing

        Dim _Log As String = ""

        ' Clears the error messages left on fields by a previous attempt before validating again.
        Call Funcoes.Limpa_Mensagens_Erro(Me)
        Dim Tamanho As Nullable(Of Thickness)

        Try

            'Exibe a tela de espera
            Call Modulo_Animacoes.Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Tamanho, True, Nothing)

            ' Any error raised here lands in the Catch blocks below. A search that finishes is
            ' completed in Controlador_Pesquisa_Concluida, which hides the wait screen.
            Controlador.Pesquisar()

            'LOG DE IMPRESSÃO.
            _Log = "Imprimiu relatório - " & Ex_Enumeradores.Ler_Nome(Controlador.Tipo)
            ' The log text includes the readable name of the selected report type.
            Log.Escrever([Enum].Modulo.Relatorios, [Enum].Telas.Rel_Estatistica_Orcamentos, [Enum].Acao_INTERMEDIARIO.Imprimir, _Log)


        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Maps the field name carried by the exception to the control that gets the message
            ' and focus. Any other name leaves Ctrl_Focus as Nothing, so the dialog focuses no
            ' field.
            Select Case ex.Nome_Campo

                Case "Data Inicial"
                    Ctrl_Focus = Dtp_Inicio
                    CType(Dtp_Inicio, JaltaRioTextBox).Mensagem_Erro = ex.Message

                Case "Data Final"
                    Ctrl_Focus = Dtp_Fim
                    CType(Dtp_Fim, JaltaRioTextBox).Mensagem_Erro = ex.Message

            End Select
            ' The dialog opens and printing is enabled again only inside the callback, after the
            ' wait screen has been hidden.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Ctrl_Focus, Nothing, "", TextAlignment.Center, False, True, False)
                                                                         btnImprimir.IsEnabled = True
                                                                     End Sub, False, Nothing)
        Catch ex As Excecoes.Validacao.Campo_Incorreto
            Select Case ex.Nome_Campo

                ' The only Campo_Incorreto field mapped here is the branch, which is shown on
                ' Text_Filial.
                Case "Filial Acesso"
                    Ctrl_Focus = Text_Filial
                    Text_Filial.Mensagem_Erro = ex.Message
            End Select
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Ctrl_Focus, Nothing, "", TextAlignment.Center, False, True, False)
                                                                         btnImprimir.IsEnabled = True
                                                                     End Sub, False, Nothing)
        Catch ex As Exception
            ' Other exceptions show only their message, with no field highlighted.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Ctrl_Focus, Nothing, "", TextAlignment.Center, False, True, False)
                                                                         btnImprimir.IsEnabled = True
                                                                     End Sub, False, Nothing)
        End Try

    End Sub

#Region "Funções Controlador"

    Private Sub Controlador_Pesquisa_Concluida(ByVal sender As Object, ByVal e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida

        ' Marks the event as handled because this screen deals with both the error and the success
        ' case itself.
        e.Handled = True

        If Not e.Exception Is Nothing Then

            ' A failed search shows the exception's message and enables printing again, and the
            ' report is not opened.
            Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                                         Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", e.Exception.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing, Nothing, "", TextAlignment.Center, False, True, False)
                                                                         btnImprimir.IsEnabled = True
                                                                     End Sub, False, Nothing)
            Exit Sub

        End If

        ' This call runs only when e.Exception is not set. The
        ' report opens only after the wait screen is hidden.
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Sub()
                                                                     Controlador.Abrir_Relatorio()
                                                                 End Sub, False, Nothing)
    End Sub

#End Region

#Region "Botões Controle"

    Private Sub Text_Filiais_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The branch search passes no filter lambda, so every branch is offered. The current text
        ' of Text_Filial is its starting search text.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Vendedor, Nothing,
                                               Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, New Thickness, Text_Filial, False, False,
                                               Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, True, True, True, "")
    End Sub

#End Region


End Class
