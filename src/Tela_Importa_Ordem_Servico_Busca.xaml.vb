Imports System.Data.Entity
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports JaltaRio_Classe_Dados

''' <summary>
''' Tela utilizada para os filtros de busca das ordens de serviço a importar
''' </summary>
Public Class Tela_Importa_Ordem_Servico_Busca
    
#Region "Propriedades"

    ''' <summary>
    ''' Controlador da tela principal de pesquisa de ordem de serviço externa
    ''' </summary>
    Public Property Tela_Pai As ServiceOrderImportScreen

    ''' <summary>
    ''' Responsável por executar a pesquisa de clientes
    ''' </summary>
    Private WithEvents _Pesquisa_Cli_For As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Construtor"

    ''' <summary>
    ''' Constructor padrão
    ''' </summary>
    Public Sub New(Tela_Pai As ServiceOrderImportScreen)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Tela_Pai = Tela_Pai

    End Sub

#End Region

#Region "Eventos Tela"

    ''' <summary>
    ''' Evento de load da tela, move o foco para o primeiro objeto da tela
    ''' </summary>
    ''' <param name="sender">Obrigatório para handles</param>
    ''' <param name="e">Obrigatório para handles</param>
    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Buscas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Moving focus forward from the control itself lands on its first focusable field.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

    ''' <summary>
    ''' Evento click do botão limpar
    ''' </summary>
    Private Sub B_Limpar_Click() Handles B_Limpar.Click

        ' Clears the filter values, then restarts the detail list with Nothing as its source.
        Me.Tela_Pai.Controlador_OS.Controlador_Filtro.Limpar_Propriedades()
        Me.Tela_Pai.Controlador_OS.Inicia_Lista_Nao_Editavel(Of Movimento_Ordem_Servico_Detalhe)(Nothing, False, False)

    End Sub

#End Region

#Region "Eventos Teclado"

    ''' <summary>
    ''' Responsável por verificar quais teclas foram precionadas e executar a funçao dentro de cada uma
    ''' </summary>
    ''' <param name="sender">Obrigatório para handles</param>
    ''' <param name="e">Responsável por analizar qual tecla foi apertada</param>
    Private Sub Tela_Movimento_Ordem_Servico_Lancamento_Buscas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Every key starts as handled and only the Case Else branch releases it, so F2, F5, F11
        ' and Escape never reach parent controls, while other keys still do. F2 is consumed here
        ' with no action.
        e.Handled = True

        Select Case e.Key

            Case Key.F2

            Case Key.F5

                If B_Limpar.IsEnabled Then

                    ' Focus moves to the button before its handler runs, the same order as a mouse
                    ' click. Keys are ignored while the button is disabled.
                    B_Limpar.Focus()
                    B_Limpar_Click()

                End If

            Case Key.F11

                If B_Buscar.IsEnabled Then

                    B_Buscar.Focus()
                    B_Buscar_Click()

                End If

            Case Key.Escape

                If B_Voltar.IsEnabled Then

                    B_Voltar.Focus()
                    B_Voltar_Click()

                End If

            Case Else

                e.Handled = False

        End Select

    End Sub

#End Region

#Region "Eventos Objetos"

    ''' <summary>
    ''' Responsável por permitir apenas números no campo de busca do número da OS
    ''' </summary>
    Private Sub Numero_OS_PreviewTextInput(sender As Object, e As System.Windows.Input.TextCompositionEventArgs) Handles Numero_OS.PreviewTextInput

        ' Text is rejected when the integer check returns an empty string. Marking the event
        ' handled keeps the character out of the box.
        If Funcoes.Verifica_Tecla_Integer(e.Text, False) = "" Then

            e.Handled = True

        End If

    End Sub

    ''' <summary>
    ''' Click na lupa do campo funcionário
    ''' </summary>
    Private Sub Tecnico_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Tecnico_Busca.Clicou_Lupa

        ' The technician search lives only in this method, so its events are attached with
        ' AddHandler below rather than Handles.
        Dim Pesquisa_Funcionarios As New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários - Busca", New String() {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"}, "", "", "Nome", New Tela_Funcionarios_Busca_Filtro, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New Classe_Funcionarios(False, False), Nothing, Nothing, "", Nothing)

        With Pesquisa_Funcionarios.Controlador.Controlador_Filtro

            ' The filter is cleared first so the settings that follow are the only ones applied.
            ' Results are limited to active technicians, three per page.
            .Limpar_Propriedades()
            .Todos_Ativo_Inativo = False
            .Ativo = True

            .Todos_Vendedor_Tecnico = False
            .Vendedor = False
            .Tecnico = True
            .Vendedor_Tecnico = True

            .Registros_Pagina = 3

        End With

        ' Photos are searched only while the full employee template is shown.
        AddHandler Pesquisa_Funcionarios.Alterou_Template, Sub(send As Object, Nome_Template As String) Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_Funcionarios", True, False)

        AddHandler Pesquisa_Funcionarios.Terminou_Pesquisa, AddressOf _Pesquisa_Tecnico_Terminou_Pesquisa

        Pesquisa_Funcionarios.Abrir_Selecao(Tela_Pai.Container, Tela_Pai.Container_Desabilitar, Abertas_De, Tecnico_Busca.Text, New Thickness(30, 25, 30, 25), Tecnico_Busca, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Click na lupa do campo cliente
    ''' </summary>
    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' A new search is built on each click. Assigning it to the WithEvents field moves the
        ' Handles subscription of _Pesquisa_Cliente_Terminou_Pesquisa to this instance.
        _Pesquisa_Cli_For = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, S9_Classes.Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Todas, New S9_Classes.Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Cli_For.Alterou_Template, AddressOf _Pesquisa_Cliente_Alterou_Template

        ' Photo search is set from the starting layout here. The template handler above updates it
        ' on later changes.
        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = If(_Pesquisa_Cli_For.Layout_Inicial = "Busca_Completa_CliFor", True, False)

        _Pesquisa_Cli_For.Abrir_Selecao(Tela_Pai.Container, Tela_Pai.Container_Desabilitar, Combo_Tipo_OS, Cliente_Busca.Text, Nothing, Cliente_Busca, False, True, True, True, True)

    End Sub

    ''' <summary>
    ''' Evento CallBack de selecao do cliente
    ''' Coloca as informações do cliente selecionado na tela
    ''' </summary>
    ''' <param name="Cancelado"> Return se o evento de selecao do cliente foi cancelado ou se completou com sucesso </param>
    ''' <param name="Entidade_Selecionada"> Retonar Entidade selecionada no banco de dados </param>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cli_For.Terminou_Pesquisa

        ' A cancelled search or a Nothing result leaves the current filter unchanged.
        If Cancelado = False Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Desabilita_Buscas stays raised while the three values are written and is cleared
            ' only after all of them are set. Valor_Salvar takes Ordem and Valor_Chave takes
            ' Codigo.
            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Desabilita_Buscas = True

            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Cli_For.Desabilita_Buscas = False

        End If

    End Sub

    ''' <summary>
    ''' Evento CallBack de selecao do técnico
    ''' Coloca as informações do técnico selecionado na tela
    ''' </summary>
    ''' <param name="Cancelado"> Return se o evento de selecao do técnico foi cancelado ou se completou com sucesso </param>
    ''' <param name="Entidade_Selecionada"> Retonar Entidade selecionada no banco de dados </param>
    Private Sub _Pesquisa_Tecnico_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios)

        If Cancelado = False Then

            If Entidade_Selecionada Is Nothing Then Exit Sub

            ' Same pattern as the client selection, written to Detalhe_Tecnico.
            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Desabilita_Buscas = True

            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Valor_Salvar = Entidade_Selecionada.Ordem
            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Valor_Chave = Entidade_Selecionada.Codigo
            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Valor_Detalhe = Entidade_Selecionada.Nome

            Tela_Pai.Controlador_OS.Controlador_Filtro.Detalhe_Tecnico.Desabilita_Buscas = False

        End If

    End Sub

    ''' <summary>
    ''' Ativa a pesquisa de fotos quando o template de busca completa do cliente é selecionado
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Alterou_Template(send As Object, Nome_Template As String)

        _Pesquisa_Cli_For.Controlador.Pesquisar_Fotos = If(Nome_Template = "Busca_Completa_CliFor", True, False)

    End Sub

    ''' <summary>
    ''' Evento de click do botão voltar
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' After the panel hides, focus returns to the parent's filter button so keyboard use can
        ' continue there.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.B_Filtros.Focus(), False, Nothing)

    End Sub

    ''' <summary>
    ''' Evento de click do botão buscar
    ''' </summary>
    Private Sub B_Buscar_Click() Handles B_Buscar.Click

        ' The search runs in the completion callback, so it starts only after the panel has been
        ' hidden.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() Tela_Pai.Pesquisar(), False, Nothing)

    End Sub


#End Region

End Class
