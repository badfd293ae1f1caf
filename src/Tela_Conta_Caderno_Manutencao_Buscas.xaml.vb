' Search panel for a parent maintenance screen. The user picks a branch and a client through
' lookup dialogs whose results go into the parent controller's filter, then runs the controller's
' search, clears the filter, or hides the panel. All search state lives in the parent passed to
' the constructor. The panel itself keeps only the client lookup dialog, so that the dialog's
' completion event can be handled. F11, F5 and Escape call the same handlers as the search, clear
' and back buttons.
Imports System.Data.Linq.SqlClient
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Funcoes.Tamanhos_Dialogo_Modal

Public Class Tela_Conta_Caderno_Manutencao_Buscas
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler below stays attached. Each magnifier
    ''' click assigns a new instance, and the handler then follows the new dialog.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For,
                                                                  Tela_Cli_For)
    ''' <summary>
    ''' Supplies the controller, root screen and spinner used by every handler here. It is set once
    ''' in the constructor.
    ''' </summary>
    Private ReadOnly _Tela_Pai As Tela_Conta_Caderno_Manutencao

    Public Sub New(Tela_Pai As Tela_Conta_Caderno_Manutencao)
        InitializeComponent()
        Me._Tela_Pai = Tela_Pai

    End Sub


#Region "Buscas"
    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa
        ' Branch lookup goes through the parent's filter detail. The branch field's current text
        ' is passed as the starting search value.
        _Tela_Pai.Controlador.Filtro.Detalhe_Filial.Selecionar(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si,
                                                           "Filiais - Busca", Cliente_Busca, Nothing, Filial_Busca.Text,
                                                           Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing,
                                                           Filial_Busca, False, False,
                                                           S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                           Nothing, 0, True, True, True, "")
    End Sub

    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa
        ' A fresh dialog is built on every click with three selectable template names. Its filter
        ' and photo settings are then configured before it opens.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For,
                                                           Tela_Cli_For)("Clientes - Busca",
                                                                         New String() _
                                                {"Busca_Simples_CliFor",
                                                 "Busca_Media_CliFor",
                                                 "Busca_Completa_CliFor"},
                                                                         "Estilo_Expander_Busca_Financeiro",
                                                                         "Estilo_Borda_Externa_Financeiro", "Nome",
                                                                         New CustomerSupplierSearchFilterView(),
                                                                         Nothing, Nothing, False, False, Nothing, "",
                                                                         "Últimos Acessados", Nothing, True, Nothing,
                                                                         False,
                                                                         S9_Ambiente.Ambiente.Versao_Shop.
                                                                             Esportes,
                                                                         New Classe_Cli_For(False, False),
                                                                         Nothing, Nothing, "", Nothing)
        ' Clears any filter properties first, then restricts the dialog to active client-type
        ' records only, three per page.
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
            .Registros_Pagina = 3
        End With
        ' Photos are searched only while the full template is shown. This handler keeps that flag
        ' in sync when the user switches templates, and the next line sets it for the initial
        ' layout.
        AddHandler _Pesquisa_Cliente.Alterou_Template,
            Sub(send, Nome_Template)
                _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
            End Sub
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")
        ' The client field's typed text seeds the dialog's search.
        _Pesquisa_Cliente.Abrir_Selecao(_Tela_Pai.Tela_Raiz, Nothing, B_Buscar_Conta_Caderno,
                                        Cliente_Busca.Text, Nothing, Cliente_Busca, False, True, True, True, True)
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) _
        Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' A cancelled dialog or an empty selection leaves the parent's client filter unchanged.
        If Not Cancelado Then
            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If
            ' Desabilita_Buscas is raised while the three values are written and reset afterwards.
            ' Without the reset it would stay True.
            _Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = True
            ' The record's Ordem becomes the value to save, Codigo the key and Nome the displayed
            ' detail.
            _Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
            _Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
            _Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
            _Tela_Pai.Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = False
        End If
    End Sub

#End Region

#Region "Ações de comando"

    Private Sub B_Mostrar_Contas_Click() Handles B_Buscar_Conta_Caderno.Click
        B_Buscar_Conta_Caderno.Focus()
        ' The editable list is initialised only when it is missing or empty. It is then cleared,
        ' so rows from an earlier search do not remain beside the new results.
        If Me._Tela_Pai.Controlador.Lista Is Nothing OrElse Me._Tela_Pai.Controlador.Lista.Count = 0 Then
            Me._Tela_Pai.Controlador.Inicia_Lista_Editavel(Nothing)
        End If
        Me._Tela_Pai.Controlador.Limpa_Lista()

        Dim Campo_Focus As Control = B_Buscar_Conta_Caderno
        Dim Mensagem_Erro = ""

        ' The spinner is shown before the search. The error path hides it and shows the message
        ' dialog once it is hidden.
        Me._Tela_Pai.Exibir_Espera_Circular()
        Try
            Me._Tela_Pai.Controlador.Pesquisar(False, False)
        Catch ex As Campo_Obrigatorio_Branco
            Mensagem_Erro = ex.Message
            ' For a required-field error named "Cliente", focus and the inline message go to the
            ' client field. Any other field name keeps focus on the search button.
            Select Case ex.Nome_Campo
                Case "Cliente"
                    Campo_Focus = Cliente_Busca
                    Cliente_Busca.Mensagem_Erro = ex.Message
            End Select
            GoTo Trata_Erro
        Catch ex As Exception
            Mensagem_Erro = ex.Message
            GoTo Trata_Erro
        End Try
        ' On success this jumps past the error block to the end of the method.
        GoTo Termino
Trata_Erro:
        ' The dialog is passed as the callback for hiding the spinner, so it appears only after
        ' the spinner is hidden. Campo_Focus is handed to it.
        Me._Tela_Pai.Ocultar_Espera_Circular(Sub() S9_Funcoes.Dialogo.Exibir(Tela_Raiz_Buscas_Conta_Caderno, Tela_Em_Si_Buscas_Conta_Caderno, "Atenção", Mensagem_Erro,
                                                                  Nothing, Nothing, False, "", Modal_Ajuste_Altura_Conteudo, Nothing,
                                                                  Campo_Focus, Nothing, "", TextAlignment.Center, False, False, False))
Termino:

    End Sub


    Private Sub B_Limpar_Conta_Caderno_Click() Handles B_Limpar_Conta_Caderno.Click
        ' Clears error marks on this panel, then resets the controller's filter.
        Limpa_Mensagens_Erro(Me)
        Me._Tela_Pai.Controlador.Limpar_Filtro()
    End Sub

    Private Sub B_Cancelar_Conta_Caderno_Click() Handles B_Voltar_Conta_Caderno.Click
        ' Hides this panel and, through the callback, returns focus to the parent's search button.
        Ocultar_Tela(Me, 300, 0, True, Sub() _Tela_Pai.B_Buscar.Focus(), False, Nothing)
    End Sub

#End Region

    Private Sub Tela_Manutencao_Conta_Caderno_Buscas_KeyDown(sender As Object, e As KeyEventArgs) _
        Handles Me.KeyDown
        ' Handled is set up front and reset in Case Else. Only the three shortcut keys are
        ' consumed, and every other key continues to the panel's controls.
        e.Handled = True
        Select Case e.Key
            Case Key.F11
                Me.B_Mostrar_Contas_Click()

            Case Key.F5
                Me.B_Limpar_Conta_Caderno_Click()

            Case Key.Escape
                Me.B_Cancelar_Conta_Caderno_Click()

            Case Else
                e.Handled = False
        End Select
    End Sub

End Class
