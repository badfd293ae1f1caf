' Lets the user set filters and options for closing accounts, checks them, and runs the close on a
' background task. The controller is the screen's DataContext, so the bound fields edit it
' directly. The lookup buttons fill the controller's detail objects: the customer and salesperson
' searches hand their choice back through Terminou_Pesquisa handlers, and the chart-of-accounts
' screen through Gravou_Plano3. A DirtyChecker, started once on the first Loaded, turns the close
' button on only after fields change. F2 or the button starts the confirmation balloon, and its
' Verifica_Sucesso event calls Fechar_Contas. After a successful run the checker is started again
' and the Minha Lista panel is slid open.
Imports System.Data.Entity
Imports System.Windows
Imports System.Windows.Media.Animation
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classe_Dados.Util.Quantidade_Decimal
Imports S9_Utilitarios_Dados.Recursos
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports S9_Funcoes.Dialogo
Imports S9_Funcoes.Funcoes
Imports S9_Funcoes.Modulo_Animacoes
Imports S9_Utilitarios_Dados

Public Class Tela_Conta_Caderno_Fecha_Conta
    Inherits JaltaRioTela_Acoplavel

#Region "Enums"

    ''' <summary>
    ''' Passed to Arquivos_Ajuda.Abrir_Ajuda on F1 through the read-only Tela_Enum property.
    ''' </summary>
    Private _Tela_Enum As Enumerador.Tela_Origem_Logs = Enumerador.Tela_Origem_Logs.Conta_Caderno_Fecha_Conta

#End Region

#Region "Classes"

    ''' <summary>
    ''' Holds the filter, dates and options that the XAML binds to. Its Fechar_Contas method is run
    ''' on a thread-pool task by the Fechar_Contas routine below.
    ''' </summary>
    Private _Controlador As New Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2

#End Region

#Region "Buscas"

    ''' <summary>
    ''' Built again each time the configuration menu item is chosen, passing this screen as its
    ''' owner.
    ''' </summary>
    Private WithEvents _Tela_Configuracao As Tela_Conta_Caderno_Fecha_Conta_Configuracoes

    ''' <summary>
    ''' A new instance is created on every magnifier click. WithEvents lets the Handles clause on
    ''' _Pesquisa_Cliente_Terminou_Pesquisa attach to whichever instance is current.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)

    Private WithEvents _Pesquisa_Vendedor As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)

#End Region

#Region "Cadastros"

    Private WithEvents _Cad_Plano3 As PlanoContasNivel3Tela

#End Region

#Region "Auxiliares"

    ''' <summary>
    ''' Created afresh for each close run. It is hidden again when the run ends and inside the
    ''' Plano3 screen callbacks.
    ''' </summary>
    Private _Espera_Circular_Fechar_Contas As Espera_Circular

    ''' <summary>
    ''' Created in the Loaded handler with Tela_Em_Si as its container. DirtyChanged drives whether
    ''' B_Fechar_Contas is enabled.
    ''' </summary>
    Private WithEvents _DC As DirtyChecker

    ''' <summary>
    ''' Whether the Minha Lista panel is shown. Only Mostra_Esconde_Minha_Lista changes it, so the
    ''' flag and the storyboard that last ran stay in step.
    ''' </summary>
    Private _Menu_Aberto As Boolean = False

#End Region

#Region "Propriedades"

    Public ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    Public ReadOnly Property Controlador As Classe_Financeiro_Conta_Caderno_Fecha_Conta_v2
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region "NewClass"

    Public Sub New()

        InitializeComponent()

        ' Points every binding on the screen at the controller, so typing into a field updates the
        ' controller's properties.
        Me.DataContext = Me._Controlador

    End Sub

#End Region

#Region "DirtyChecker"

    Private Sub _DC_DirtyChanged(sender As System.Windows.DependencyObject, e As DirtyChangedEventArgs) Handles _DC.DirtyChanged

        ' The close button follows the checker. After fields are cleared and after a successful
        ' close, _DC.Start is called again.
        B_Fechar_Contas.IsEnabled = e.Dirty

    End Sub

#End Region

#Region "Métodos e Sub-Rotinas"

    Public Sub B_Minha_Lista_Click() Handles B_Minha_Lista.Click

        Mostra_Esconde_Minha_Lista()

    End Sub

    ''' <summary>
    ''' Toggles the panel. With Somente_Esconder True it can only hide: a closed panel returns at
    ''' once, and an open panel goes to the Else branch and runs Esconde_Minha_Lista.
    ''' </summary>
    Public Sub Mostra_Esconde_Minha_Lista(Optional ByVal Somente_Esconder As Boolean = False)

        If _Menu_Aberto = False And Somente_Esconder Then Exit Sub

        Dim StoryBoard_Mostra_Minha_Lista As New Storyboard

        B_Minha_Lista.Focus()

        If Not _Menu_Aberto Then

            _Menu_Aberto = True

            ' The storyboards are found by resource key. Tag is set to False while the panel is
            ' open and to True while it is closed.
            StoryBoard_Mostra_Minha_Lista = FindResource("Mostra_Minha_Lista")

            B_Minha_Lista.Tag = False

            B_Minha_Lista.Focus()

        Else

            StoryBoard_Mostra_Minha_Lista = FindResource("Esconde_Minha_Lista")

            _Menu_Aberto = False

            B_Minha_Lista.Tag = True

        End If

        ' Starts whichever storyboard the branch above picked.
        StoryBoard_Mostra_Minha_Lista.Begin()

    End Sub

    ''' <summary>
    ''' Reacts only when the clicked menu entry is MENU_CONFIGURAR_TELA. Any other entry is ignored.
    ''' </summary>
    Private Sub Menu_Opcoes_Conta_Cliente_Fecha_Conta_Click(sender As Object, e As RoutedEventArgs)

        If Menus.Retorna_Menu_Clicado(e.OriginalSource) = "MENU_CONFIGURAR_TELA" Then

            ' In a single-line If, every statement joined by ':' belongs to the If. So the Exit
            ' Sub runs only when the permission is missing, right after the dialog is shown.
            If Not Classe_Permissoes_Telas_Configuracao.FECHAMENTO_CONTA_CLIENTE Then _
                Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                       "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.",
                       Botao_OK:=B_Fechar_Contas) : Exit Sub

            _Tela_Configuracao = New Tela_Conta_Caderno_Fecha_Conta_Configuracoes(Me)

            ' The log entry is written before the screen appears. The opacity callback then
            ' focuses the chart-of-accounts field of the configuration screen.
            Util.Log.Log.Escrever(Util.Log.Enum.Modulo.Financeiro,
                                  Util.Log.Enum.Telas.Fechamento_de_Conta,
                                  Util.Log.Enum.Acao_BASICO.Editar_Configuracoes_de_Telas)

            Exibir_Tela(_Tela_Configuracao, Tela_Raiz, Tela_Em_Si,
                        CallBack_Opacidade:=Sub() _Tela_Configuracao.Plano_Contas3_Busca.Focus())

        End If

    End Sub

    Private Sub B_Ajuda_Fechar_Contas_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Fechar_Contas.MouseUp

        ' Static keeps the popup between clicks. A new one is built only when there is none or the
        ' last one is closed, so repeated clicks never stack popups.
        Static _ajudaPopup As Ajuda_Conta_Caderno_Fechar_Contas

        If _ajudaPopup Is Nothing OrElse _ajudaPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then

            _ajudaPopup = New Ajuda_Conta_Caderno_Fechar_Contas

            _ajudaPopup.Mostrar(Me, B_Ajuda_Fechar_Contas, Nothing)

        End If

    End Sub

    Private Sub Tela_Fecha_Conta_Conta_Caderno_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front. Case Else sets it back to False, so keys other than F1, F2 and
        ' Escape keep routing.
        e.Handled = True

        Select Case e.Key

            Case Input.Key.F1

                Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Input.Key.F2

                ' Focus moves to the button first, so any field being edited loses focus before
                ' the close starts. The handler is called directly, so F2 works even while the
                ' button is disabled.
                B_Fechar_Contas.Focus()
                B_Fechar_Contas_Click()

            Case Input.Key.Escape

                ' Escape closes the whole screen through its control buttons.
                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Filial_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Busca.Clicou_Lupa

        ' Opens the branch lookup on the filter's branch detail, seeded with the text already
        ' typed in Filial_Busca.
        _Controlador.Filtro.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca",
                                                       Cliente_Busca,
                                                       Nothing,
                                                       Filial_Busca.Text,
                                                       Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                       New Thickness,
                                                       Filial_Busca,
                                                       False, False,
                                                       Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                       Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Cliente_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Cliente_Busca.Clicou_Lupa

        ' Offers three layouts: simple, medium and complete. Photo search is wanted only in the
        ' complete layout.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                              {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                                                                                              "Estilo_Expander_Busca_Financeiro",
                                                                                              "Estilo_Borda_Externa_Financeiro",
                                                                                              "Nome",
                                                                                              New CustomerSupplierSearchFilterView,
                                                                                              Nothing, Nothing, False, False, Nothing, "",
                                                                                              "Últimos Acessados",
                                                                                              Nothing, True, Nothing, False,
                                                                                              Ambiente.Versao_Shop.Todas,
                                                                                              New Classe_Cli_For(False, False),
                                                                                              Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Cliente.Alterou_Template,
            Sub(send As Object, Nome_Template As String)

                ' Keeps Pesquisar_Fotos in step when the user switches layout while the search is
                ' open.
                _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

            End Sub

        ' Sets the flag for the first layout too, since Alterou_Template only fires on later
        ' switches.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Cliente.Controlador.Controlador_Filtro

            .Limpar_Propriedades()
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False

            .Todos_Ativo_Inativo = True
            .Ativo = True

            .Registros_Pagina = 3

        End With

        ' Seeded with the text already typed in Cliente_Busca.
        _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Vendedor_Busca, Cliente_Busca.Text, New Thickness, Cliente_Busca, False, True, True, True, True)

    End Sub

    Private Sub Vendedor_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Vendedor_Busca.Clicou_Lupa

        ' Built the same way as the customer search, with the staff layouts. Pesquisar_Fotos is
        ' set only on a layout change here, and the filter is left as the search builds it.
        _Pesquisa_Vendedor = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores - Busca",
                                                                                              {"Busca_Simples_Funcionarios", "Busca_Media_Funcionarios", "Busca_Completa_Funcionarios"},
                                                                                              "Estilo_Expander_Busca_Financeiro",
                                                                                              "Estilo_Borda_Externa_Financeiro",
                                                                                              "Nome",
                                                                                              New Tela_Funcionarios_Busca_Filtro,
                                                                                              Nothing, Nothing, False, False, Nothing, "",
                                                                                              "Últimos Acessados",
                                                                                              Nothing, True, Nothing, False,
                                                                                              Ambiente.Versao_Shop.Todas,
                                                                                              New Classe_Funcionarios(False, False),
                                                                                              Nothing, Nothing, "", Nothing)

        AddHandler _Pesquisa_Vendedor.Alterou_Template,
            Sub(send As Object, Nome_Template As String)

                _Pesquisa_Vendedor.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

            End Sub


        _Pesquisa_Vendedor.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Vendedor_Busca, Vendedor_Busca.Text, New Thickness, Vendedor_Busca, False, True, True, True, True)

    End Sub

    Private Sub Operacao_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Operacao_Busca.Clicou_Lupa

        ' Copies the internal operation types so the lambda below can exclude them. With types A
        ' and B internal, only operations whose Tipo is neither are listed.
        Dim Operacoes_Internas As New List(Of String)

        For Each Tipo As String In Ambiente.Movimento.Operacoes_Internas_Tipos

            Operacoes_Internas.Add(Tipo)

        Next

        _Controlador.Detalhe_Operacoes.Selecionar(Tela_Raiz, Tela_Em_Si, "Operações de Saída - Busca",
                                                  Combo_Tabela_Preco,
                                                  Nothing,
                                                  Operacao_Busca.Text,
                                                  Function(F) Not Operacoes_Internas.Contains(F.Tipo),
                                                  Nothing, Nothing, "Nome", Nothing, Nothing,
                                                  New Thickness,
                                                  Operacao_Busca,
                                                  False, False,
                                                  Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                  Nothing, 0, True, True, True, "")

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' A cancelled search leaves the current customer in the filter unchanged.
        If Cancelado Then Exit Sub

        ' Desabilita_Buscas is True while Ordem, Codigo and Nome go into Valor_Salvar, Valor_Chave
        ' and Valor_Detalhe, and is cleared afterwards. The salesperson and Plano3 handlers follow
        ' the same pattern.
        _Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = True

        _Controlador.Filtro.Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador.Filtro.Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Filtro.Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome

        _Controlador.Filtro.Detalhe_Cli_For.Desabilita_Buscas = False

    End Sub

    Private Sub _Pesquisa_Vendedor_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Vendedor.Terminou_Pesquisa

        ' A cancelled search leaves the current salesperson in the filter unchanged.
        If Cancelado Then Exit Sub

        _Controlador.Filtro.Detalhe_Vendedor.Desabilita_Buscas = True

        _Controlador.Filtro.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
        _Controlador.Filtro.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
        _Controlador.Filtro.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Nome

        _Controlador.Filtro.Detalhe_Vendedor.Desabilita_Buscas = False

    End Sub

    Private Sub Plano_Contas3_Busca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Plano_Contas3_Busca.Clicou_Lupa

        ' Opens the lookup on the controller's level-3 chart-of-accounts detail, seeded with the
        ' text already typed.
        _Controlador.Detalhe_Plano_Contas3.Selecionar(Tela_Raiz, Tela_Em_Si, "Planos de Contas 3 - Busca",
                                                      Tipo_Parcelamento,
                                                      Nothing,
                                                      Plano_Contas3_Busca.Text,
                                                      Nothing, Nothing, Nothing, "Nome", Nothing, Nothing,
                                                      New Thickness,
                                                      Plano_Contas3_Busca,
                                                      False, False,
                                                      Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                      Nothing, 0, True, True, True, "")

    End Sub

    Private Sub Conta_Bsca_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Conta_Bsca.Clicou_Lupa

        ' Opens the lookup on the controller's bank-account detail, seeded with the text already
        ' typed.
        _Controlador.Detalhe_Conta_Bancaria.Selecionar(Tela_Raiz, Tela_Em_Si, "Contas Bancárias - Busca",
                                                       Check_Gerar_Saida,
                                                       Nothing,
                                                       Conta_Bsca.Text,
                                                       Nothing, Nothing, Nothing, "Nome", Nothing, Nothing,
                                                       New Thickness,
                                                       Conta_Bsca,
                                                       False, False,
                                                       Ambiente.Estilo_Borda_Fundo_Modulos.Financeiro,
                                                       Nothing, 0, True, True, True, "")

    End Sub

    ''' <summary>
    ''' Only starts the confirmation balloon. The close itself starts when the balloon raises
    ''' Verifica_Sucesso.
    ''' </summary>
    Private Sub B_Fechar_Contas_Click() Handles B_Fechar_Contas.Click

        Balao_Fechar.Iniciar()

    End Sub

    Private Sub Tela_Fecha_Conta_Conta_Caderno_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' Static keeps the checker from being created twice, because WPF can raise Loaded more
        ' than once for the same element.
        Static _dirtyCheckerStarted As Boolean = False

        If _dirtyCheckerStarted Then Exit Sub

        _dirtyCheckerStarted = True

        _DC = New DirtyChecker

        _DC.Container = Tela_Em_Si

        _DC.Start()

        ' Moves focus to the first focusable element after the screen itself.
        Me.MoveFocus(New Input.TraversalRequest(System.Windows.Input.FocusNavigationDirection.Next))

    End Sub

    Private Sub B_Limpar_Campos_Click(sender As Object, e As RoutedEventArgs) Handles B_Limpar_Campos.Click

        ' Error marks, controller values and the dirty baseline are reset together, so the close
        ' button is disabled until the next edit.
        Funcoes.Limpa_Mensagens_Erro(Tela_Em_Si)

        Controlador.Limpar_Campos()

        _DC.Start()

    End Sub

    Private Sub Cliente_Busca_Lost_Focus(sender As Object, e As RoutedEventArgs) Handles Cliente_Busca.LostFocus

        ' With no customer ("" or "0"), the day field is enabled and Fechar_Contas requires it.
        ' With a customer chosen, the field is disabled and the customer's own day is used.
        If Cliente_Busca.Text = "" Or Cliente_Busca.Text = "0" Then

            Dia_Fechamento_Conta.IsEnabled = True

        Else

            Dia_Fechamento_Conta.IsEnabled = False

        End If

    End Sub

    Private Sub B_Plano_3_Click(sender As Object, e As RoutedEventArgs) Handles B_Plano_3.Click

        ' Opens the level-3 chart-of-accounts screen with minimize and maximize hidden. Its
        ' Gravou_Plano3 and Fechou_Tela events are handled below.
        _Cad_Plano3 = New PlanoContasNivel3Tela(True, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, "")

        _Cad_Plano3.Botoes_Controle_Tela.Mostra_Minimizar = False
        _Cad_Plano3.Botoes_Controle_Tela.Mostra_Maximizar_Restaurar = False

        Exibir_Tela(_Cad_Plano3, Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)

    End Sub

    Private Sub Cad_Plano3_Gravou(Registro As Plano_Contas3) Handles _Cad_Plano3.Gravou_Plano3

        ' A saved record is copied into the controller's Plano3 detail. With Nothing, the screen
        ' is only hidden.
        If Registro IsNot Nothing Then

            Me._Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = True

            Me._Controlador.Detalhe_Plano_Contas3.Valor_Chave = Registro.Codigo
            Me._Controlador.Detalhe_Plano_Contas3.Valor_Salvar = Registro.Ordem
            Me._Controlador.Detalhe_Plano_Contas3.Valor_Detalhe = Registro.Nome

            Me._Controlador.Detalhe_Plano_Contas3.Desabilita_Buscas = False

        End If

        ' The callback runs after the hide animation. It also hides the wait spinner and then
        ' sends focus to Tipo_Parcelamento, the field after the chart of accounts.
        Ocultar_Tela(_Cad_Plano3, 300, 0, True,
                     Sub()

                         Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Fechar_Contas, 300, 0, True, Nothing, False, Nothing)

                         Tipo_Parcelamento.Focus()

                     End Sub,
                     False, Nothing)

    End Sub

    Private Sub Cad_Plano3_Fechou_Tela() Handles _Cad_Plano3.Fechou_Tela

        ' Closing without saving hides the screen the same way, but focus returns to the
        ' chart-of-accounts search field.
        Ocultar_Tela(_Cad_Plano3, 300, 0, True,
                     Sub()

                         Modulo_Animacoes.Ocultar_Tela(_Espera_Circular_Fechar_Contas, 300, 0, True, Nothing, False, Nothing)

                         Plano_Contas3_Busca.Focus()

                     End Sub,
                     False, Nothing)

    End Sub

    Private Sub Balao_Fechar_Verifica_Sucesso(sender As Object, e As JaltaRioBalaoAviso_Verifica_SucessoEventArgs) Handles Balao_Fechar.Verifica_Sucesso

        ' The balloon's own animations are cancelled. Fechar_Contas then shows its own dialogs and
        ' wait spinner.
        e.Cancelar_Animacoes = True

        Fechar_Contas()

    End Sub

#End Region

#Region "Exportar"

    Private Sub B_Exportar_Excel_Click(sender As Object, e As RoutedEventArgs) Handles B_Exportar_Excel.Click

        Dim ssfdFileName As String = ""

        ' Proposes "Fechar Contas.xls" in the startup folder. Cancelling the dialog or leaving the
        ' name empty ends without exporting.
        Dim ssfdSaveFile As New System.Windows.Forms.SaveFileDialog

        ssfdSaveFile.InitialDirectory = Ambiente.Sistema.StartUpPath
        ssfdSaveFile.FileName = Ambiente.Sistema.StartUpPath & "\Fechar Contas.xls"
        ssfdSaveFile.Filter = "XLS (*.xls) | *.xls"

        With ssfdSaveFile

            If .ShowDialog = System.Windows.Forms.DialogResult.OK Then

                If Not String.IsNullOrEmpty(.FileName) Then

                    ssfdFileName = .FileName

                    Try

                        ' Exports the generated-records grid as XLS. Any exception is shown in a
                        ' dialog instead of being raised.
                        DatGrid_Registros_Gerados.Exportar(Exportar:=JaltaRioControls.JaltaRioDataGrid.Formato_Exportacao.Excel_Xls,
                                                           Nome_do_Arquivo:=ssfdFileName)

                    Catch ex As Exception

                        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                               ex.Message,
                               Botao_OK:=B_Exportar_Excel)

                        Exit Sub

                    End Try

                Else

                    Exit Sub

                End If

            Else

                Exit Sub

            End If

        End With

    End Sub

#End Region

#Region "Fechar Contas"

    ''' <summary>
    ''' Each check shows one dialog and stops, so only the first missing value is reported.
    ''' </summary>
    Private Async Sub Fechar_Contas()

        'Validações
        If _Controlador.Filtro.Detalhe_Tabela_Preco.Valor_Chave Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "A Tabela de Preço deve ser informada.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        If _Controlador.Data_Compras_De Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "A Data de Compras De deve ser informada.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        If _Controlador.Data_Compras_Ate Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "A Data de Compras Até deve ser informada.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        ' The closing mode is chosen here. With no customer, the day must be filled in and
        ' Data_Type_Fechamento becomes 2. With a customer, it becomes 1 and the day is not
        ' required.
        If _Controlador.Cliente_ID Is Nothing Then

            If _Controlador.Dia_Fechamento_Conta Is Nothing Then _
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                   "O Dia Fechamento deve ser informado.",
                   Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
                   Botao_OK:=B_Fechar_Contas) : Exit Sub

            _Controlador.Data_Type_Fechamento = 2 'Dia escolhido pelo usuário.

        Else

            _Controlador.Data_Type_Fechamento = 1 'Dia de Fechamento do próprio cliente.

        End If

        ' The due date is required only when Gerar_Receber is True.
        If _Controlador.Gerar_Receber And _Controlador.Vencimento Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "O Vencimento deve ser informado.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        If _Controlador.Descricao Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "A descrição deve ser informada.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        If _Controlador.Plano3_Codigo Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "O Plano de Contas deve ser informado.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        If _Controlador.Tipo_Parcelamento Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "O Tipo Parcelamento deve ser informado.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        ' The bank account is required only when Gerar_Saida is True.
        If _Controlador.Gerar_Saida Then

            If _Controlador.Conta_Bancaria Is Nothing Then _
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
                   "A Conta Bancaria deve ser informada.",
                   Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
                   Botao_OK:=B_Fechar_Contas) : Exit Sub

        End If

        If _Controlador.Operacao_Codigo Is Nothing Then _
        Exibir(Tela_Raiz, Tela_Em_Si, "Atenção",
               "A operação deve ser informada.",
               Tamanho:=Tamanhos_Dialogo_Modal.Dialogo_Minimo,
               Botao_OK:=B_Fechar_Contas) : Exit Sub

        ' The accounts are closed; the customers closed are listed in Minha Lista.
        _Espera_Circular_Fechar_Contas = New Espera_Circular
        ' The spinner is shown before the background work starts, so the screen stays covered
        ' during the run.
        Exibir_Tela(_Espera_Circular_Fechar_Contas, Tela_Raiz, Tela_Em_Si, True, 50)
        Try
            ' The controller's Fechar_Contas runs on the thread pool. Await resumes on the UI
            ' thread, and an exception from the task is raised here.
            Await System.Threading.Tasks.Task.Run(AddressOf _Controlador.Fechar_Contas)
        Catch ex As Exception
            ' On failure, the error dialog is shown once the spinner has faded out. The dirty
            ' checker and Minha Lista are left as they were.
            Ocultar_Tela(_Espera_Circular_Fechar_Contas, 50, 0, True, Sub() Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Botao_OK:=B_Fechar_Contas))
            Exit Sub
        End Try
        Ocultar_Tela(_Espera_Circular_Fechar_Contas, 50)
        ' Restarts the checker, so the close button is disabled until the fields change again.
        _DC.Start()
        ' Because Mostra_Esconde_Minha_Lista toggles, it is called only when the panel is closed,
        ' which opens it without hiding an open one.
        If Not _Menu_Aberto Then Mostra_Esconde_Minha_Lista()

    End Sub

#End Region

End Class
