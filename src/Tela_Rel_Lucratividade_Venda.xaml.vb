' A WPF report screen for sales profitability. It gathers the filters and sends them to a report
' controller that also serves as its DataContext. The vendor and client lookups each build a fresh
' search panel and resize the screen, and the host window, to fit it. When the search ends, the
' screen returns to the root sizes and the chosen record is written into the controller's detail
' object. Printing shows a wait overlay and then calls Pesquisar. Validation exceptions point a
' dialog at the control at fault. On success, the Pesquisa_Concluida event hides the overlay, and
' the report opens once it is hidden.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Imports JaltaRioControls
Imports S9_Ambiente
Imports JaltaRio_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao

Public Class Tela_Rel_Lucratividade_Venda
    Inherits JaltaRioTela_Acoplavel

#Region "Variaveis"
    ''' <summary>
    ''' Set as the DataContext in the constructor, so the XAML bindings read and write these filter
    ''' values. WithEvents is needed for the Pesquisa_Concluida handler, which ends a successful
    ''' print.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Lucratividade_Venda_Relatorio

    ''' <summary>
    ''' Both search panels are rebuilt on every lupa click. Assigning a WithEvents field moves the
    ''' Terminou_Pesquisa handler to the newest instance, so only the panel opened last reports
    ''' back.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

    ''' <summary>
    ''' Animation duration for the vendor search panel only. The client search passes a literal 100
    ''' and shadows this field with a local of the same name.
    ''' </summary>
    Dim Tempo As Decimal = 500
    ''' <summary>
    ''' One overlay shared by the print flow. It is shown before the search and hidden either by a
    ''' catch block or by Controlador_Pesquisa_Concluida.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
#End Region

#Region "Botoes"

#Region "Ajuda Tabela"
    ''' <summary>
    ''' Static keeps the popup reference between clicks. A new popup is made only when none exists
    ''' or the last one reached the Fechado state, so repeated clicks do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Tabela_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles Ajuda_Tabela.MouseUp
        Static Tela_Ajuda As Ajuda_Tabela_Vendas
        If Tela_Ajuda Is Nothing OrElse Tela_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Tela_Ajuda = New Ajuda_Tabela_Vendas
            Tela_Ajuda.Mostrar(Me, Ajuda_Tabela, Nothing)
        End If
    End Sub
#End Region

#End Region

#Region "Funcoes"

    ''' <summary>
    ''' The constructor runs InitializeComponent first, so the named controls exist before the
    ''' bindings resolve against Controlador.
    ''' </summary>
    Public Sub New()
        Me.InitializeComponent()
        Me.DataContext = Controlador
    End Sub

    Private Sub Me_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Keys are treated as handled by default, and every branch that does not act on a key sets
        ' Handled back to False so it keeps routing.
        e.Handled = True
        ' True when Ctrl is held, checked with a bitwise mask, so Ctrl+Shift+P still counts as
        ' Ctrl+P.
        Dim control = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If control Then
                    ' The shortcut follows the button's enabled state, so Ctrl+P cannot print
                    ' while the button is disabled.
                    If B_Imprimir.IsEnabled() = True Then
                        B_Imprimir_Click()
                    End If
                    ' Exit Select skips the reset below, so Ctrl+P is consumed even when the
                    ' button is disabled. A plain P falls through to Handled = False and reaches
                    ' text boxes as normal typing.
                    Exit Select
                End If
                e.Handled = False
            Case Key.Escape
                'fecha janela
                Botoes_Controle_Tela.Fechar()
                Exit Select
            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' Swallows double clicks on the window control buttons so they go no further up the tree.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub
#End Region

#Region " Text Nota"

#Region "Text_Filial"
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        ' The branch lookup goes through the controller's detail object, while the vendor and
        ' client lookups below build their own search panels in this class.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Vendedor, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "Nome", Nothing, Nothing, Nothing, Text_Filial, True, False, Ambiente.Estilo_Borda_Fundo_Modulos.Media, Nothing, 0, True, True, True, "")
    End Sub
#End Region

#Region "Nota"

#Region "Vendedor"
    Private Sub Text_Vendedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa
        ' A new panel per click, so filter and layout changes from an earlier search do not carry
        ' over.
        Me._Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Vendedores  - Busca",
                                                                                                                                               {"Busca_Simples_Funcionarios",
                                                                                                                                                "Busca_Media_Funcionarios",
                                                                                                                                                "Busca_Completa_Funcionarios"},
                                                                                                                                        "Estilo_Expander_Busca_Movimento",
                                                                                                                                        "Estilo_Borda_Externa_Movimento",
                                                                                                                                        "Nome",
                                                                                                                                        New Tela_Funcionarios_Busca_Filtro,
                                                                                                                                        Nothing, Nothing, False, False, Nothing, "",
                                                                                                                                        "Últimos Acessados",
                                                                                                                                        Nothing, True, Nothing, False,
                                                                                                                                        Ambiente.Versao_Shop.Padrao,
                                                                                                                                        New Classe_Funcionarios(False, False),
                                                                                                                                        Nothing, Nothing, "", Nothing)

        With Me._Pesquisa_Funcionarios
            ' Photo searching is turned on only for the complete layout template and off for the
            ' simple and medium ones.
            AddHandler .Alterou_Template, Sub(ByVal send As Object, ByVal Nome_Template As String)
                                              Me._Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_Funcionarios")

                                          End Sub

            ' The filter is limited to records flagged Vendedor and not Inativo, which keeps the
            ' list to salespeople.
            With .Controlador.Controlador_Filtro
                .Vendedor = True
                .Inativo = False
            End With

            ' These minimums, 500 by 900, are the targets for both resize animations below.
            .MinHeight = 500
            .MinWidth = 900
        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' The height animation runs from the current height to 500. On completion it fixes Height
        ' to that value so the animation stops governing it, and widens a JaltaRioJanela_Host
        ' window to match.
        Animar_Altura(Tela, Tela.ActualHeight, Me._Pesquisa_Funcionarios.MinHeight, Nothing, Tempo, 0, Sub()

                                                                                                           Tela.Height = Me._Pesquisa_Funcionarios.MinHeight

                                                                                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                               Janela.Width = Me._Pesquisa_Funcionarios.MinWidth
                                                                                                           End If

                                                                                                       End Sub, False)

        ' The panel is opened only when the width animation completes. It starts at opacity 0 and
        ' then fades in over Tempo, so it appears after the screen has its new size.
        Animar_Largura(Tela, Tela.ActualWidth, Me._Pesquisa_Funcionarios.MinWidth, Nothing, Tempo, 0, Sub()

                                                                                                          Me._Pesquisa_Funcionarios.Opacity = 0

                                                                                                          Me._Pesquisa_Funcionarios.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Text_Cliente, Me.Text_Vendedor.Text, New Thickness(10, 40, 10, 10), Me.Text_Vendedor, False, True, True, True, True)

                                                                                                          JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Funcionarios, Tempo, 0, Nothing, True)

                                                                                                          Tela.Width = Me._Pesquisa_Funcionarios.MinWidth

                                                                                                          If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                              Janela.Height = Me._Pesquisa_Funcionarios.MinHeight
                                                                                                          End If

                                                                                                      End Sub, False)
    End Sub

    ''' <summary>
    ''' The screen always returns to Tela_Raiz's minimum sizes, whether the search was cancelled or
    ''' not.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        Animar_Altura(Tela, Tela.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub()

                                                                                             Tela.Height = Me.Tela_Raiz.MinHeight

                                                                                         End Sub, True)

        Animar_Largura(Tela, Tela.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub()

                                                                                            Tela.Width = Me.Tela_Raiz.MinWidth

                                                                                        End Sub, True)

        If Cancelado = False Then
            ' A search that was not cancelled but has no selection leaves the vendor filter
            ' unchanged.
            If Entidade_Selecionada Is Nothing Then Exit Sub

            With _Controlador.Detalhe_Vendedor
                ' Desabilita_Buscas is set to True for the three assignments and back to False
                ' afterwards. The saved value is Ordem, the key shown is Codigo and the detail
                ' text is Apelido.
                .Desabilita_Buscas = True
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Apelido
                .Desabilita_Buscas = False

            End With
        End If
    End Sub

#End Region

#Region "Text_Cliente Detalhe"
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        Me._Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, View_Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca",
                                                                                                                       {"Busca_Simples_CliFor",
                                                                                                                        "Busca_Media_CliFor",
                                                                                                                        "Busca_Completa_CliFor"},
                                                                                                                "Estilo_Expander_Busca_Movimento",
                                                                                                                "Estilo_Borda_Externa_Movimento",
                                                                                                                "Nome",
                                                                                                                 New CustomerSupplierSearchFilterView,
                                                                                                                 Nothing, Nothing, False, False, Nothing, "",
                                                                                                                 "Últimos Acessados",
                                                                                                                 Nothing, True, Nothing, False,
                                                                                                                 Ambiente.Versao_Shop.Padrao,
                                                                                                                 New Classe_Cli_For_Movimento,
                                                                                                                 Nothing, Nothing, "", Nothing)

        ' The filter object is replaced before its flags are set, so the flags below apply to this
        ' fresh filter and not to a default one.
        Me._Pesquisa_Cliente.Controlador.Controlador_Filtro = New Classe_Configuracoes_Filtros_Cli_For(False, "Cli_For")

        With Me._Pesquisa_Cliente.Controlador.Controlador_Filtro
            .Tipo_Cliente = True
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = False
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True
        End With

        With Me._Pesquisa_Cliente

            AddHandler .Alterou_Template, Sub(ByVal send As Object, ByVal Nome_Template As String)
                                              Me._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")

                                          End Sub

            ' Sets the photo flag for the starting layout as well, so it does not depend on a
            ' template change event to be correct.
            .Controlador.Pesquisar_Fotos = (.Layout_Inicial = "Busca_Completa_CliFor")

        End With

        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        ' Uses the panel's own Altura_Minima and Largura_Minima with a fixed 100 ms, unlike the
        ' vendor search, which uses MinHeight, MinWidth and Tempo.
        Animar_Altura(Tela, Tela.ActualHeight, Me._Pesquisa_Cliente.Altura_Minima, Nothing, 100, 0, Sub()

                                                                                                       Tela.Height = Me._Pesquisa_Cliente.Altura_Minima

                                                                                                       If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                           Janela.Width = Me._Pesquisa_Cliente.Largura_Minima
                                                                                                       End If

                                                                                                   End Sub, False)

        Animar_Largura(Tela, Tela.ActualWidth, Me._Pesquisa_Cliente.Largura_Minima, Nothing, 100, 0, Sub()

                                                                                                        ' Same sequence as the vendor search: the panel is
                                                                                                        ' hidden, opened once the width animation completes,
                                                                                                        ' then faded in over 100 ms.
                                                                                                        Me._Pesquisa_Cliente.Opacity = 0

                                                                                                        Me._Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Combo_Selencao, Me.Text_Cliente.Text, New Thickness(10, 40, 10, 10), Me.Text_Cliente, False, True, True, True, True)

                                                                                                        JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(Me._Pesquisa_Cliente, 100, 0, Nothing, True)

                                                                                                        Tela.Width = Me._Pesquisa_Cliente.Largura_Minima

                                                                                                        If TypeOf Janela Is JaltaRioJanela_Host Then
                                                                                                            Janela.Height = Me._Pesquisa_Cliente.Altura_Minima
                                                                                                        End If

                                                                                                    End Sub, False)

    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As View_Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        ' The local copy hides the 500 ms field, so the restore animation here takes 100 ms.
        Dim Tempo As Decimal = 100

        Dim Janela As Window = Janela_Responsavel
        Dim Tela As FrameworkElement = Me

        Animar_Altura(Tela, Tela.ActualHeight, Me.Tela_Raiz.MinHeight, Nothing, Tempo, 0, Sub()

                                                                                             Tela.Height = Me.Tela_Raiz.MinHeight

                                                                                         End Sub, True)

        Animar_Largura(Tela, Tela.ActualWidth, Me.Tela_Raiz.MinWidth, Nothing, Tempo, 0, Sub()

                                                                                            Tela.Width = Me.Tela_Raiz.MinWidth

                                                                                        End Sub, True)

        If Cancelado = False Then
            ' A record that is not cancelled but missing is ignored. Otherwise Ordem, Codigo and
            ' Nome go to Detalhe_Cliente, with the same guard on Desabilita_Buscas as for the
            ' vendor.
            If Entidade_Selecionada Is Nothing Then Exit Sub

            With Controlador.Detalhe_Cliente
                .Desabilita_Buscas = True
                .Valor_Salvar = Entidade_Selecionada.Ordem
                .Valor_Chave = Entidade_Selecionada.Codigo
                .Valor_Detalhe = Entidade_Selecionada.Nome
                .Desabilita_Buscas = False
            End With
        End If
    End Sub

#End Region
#End Region
#End Region

#Region "B_Imprimir"
    ''' <summary>
    ''' The handler takes no arguments, so Me_KeyDown can call it directly for Ctrl+P.
    ''' </summary>
    Private Sub B_Imprimir_Click() Handles B_Imprimir.Click
        'VALIDACAO - Sub(Validação)
        Dim Objeto_Com_Erro As Control = Nothing
        ' Clears error marks left by an earlier attempt before this one validates.
        Limpa_Mensagens_Erro(Me)

        Try
            ' The overlay goes up first. On success it is hidden by
            ' Controlador_Pesquisa_Concluida. Each catch block below hides it itself, otherwise it
            ' would stay on screen after an error.
            Exibir_Tela(Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

            'PESQUISA
            Controlador.Pesquisar()

            Dim Descricao_Log As String = "Imprimiu relatório"
            ' The log entry is written only when Pesquisar returns without throwing. It does not
            ' wait for the report to open.
            Log.Log.Escrever(Log.Enum.Modulo.Movimento, Log.Enum.Telas.Relatorios_Lucratividade_Venda, Log.Enum.Acao_INTERMEDIARIO.Imprimir, Descricao_Log)

        Catch ex As Campo_Obrigatorio_Branco
            'Campos Obrigatorios
            Select Case ex.Nome_Campo
                ' Maps the reported field name to its control and shows the message on that
                ' control. "Nota Inicial" and "Sequência Inicial" share one text box, as do the
                ' two final fields. An unlisted name leaves Objeto_Com_Erro as Nothing, so the
                ' dialog opens with no target control.
                Case "Data Inicial"
                    Objeto_Com_Erro = Data_Inicial
                    Data_Inicial.Mensagem_Erro = ex.Message
                Case "Data Final"
                    Objeto_Com_Erro = Data_Final
                    Data_Final.Mensagem_Erro = ex.Message

                Case "Tabela"
                    Objeto_Com_Erro = Combo_Tabela
                    Combo_Tabela.Mensagem_Erro = ex.Message

                Case "Nota Inicial", "Sequência Inicial"
                    Objeto_Com_Erro = Text_Inicial_Nota_Sequencia
                    Text_Inicial_Nota_Sequencia.Mensagem_Erro = ex.Message
                Case "Nota Final", "Sequência Final"
                    Objeto_Com_Erro = Text_Final_Nota_Sequencia
                    Text_Final_Nota_Sequencia.Mensagem_Erro = ex.Message

            End Select
            ' Objeto_Com_Erro is passed to the dialog, which ties the message to the field at
            ' fault.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Objeto_Com_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex2 As Campo_Incorreto
            Select Case ex2.Nome_Campo
                ' Only "Filial Acesso" is matched for Campo_Incorreto. Any other name still gets
                ' the dialog, just without a control marked.
                Case "Filial Acesso"
                    Objeto_Com_Erro = Text_Filial
                    Text_Filial.Mensagem_Erro = ex2.Message

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex2.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Objeto_Com_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex3 As Campo_Corporate
            Select Case ex3.Nome_Campo
                ' For Campo_Corporate, only the target control is picked. No Mensagem_Erro is set,
                ' so the message appears in the dialog alone.
                Case "Preço Custo"
                    Objeto_Com_Erro = Custo_Momento_Venda
                Case "Preço Custo Médio"
                    Objeto_Com_Erro = Medio_Momento_Venda

            End Select

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex3.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Objeto_Com_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
        Catch ex As Exception
            ' Any other failure gets the title "Erro" instead of "Atenção". Objeto_Com_Erro is
            ' still Nothing at this point.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno, Nothing, Objeto_Com_Erro, Nothing, "", TextAlignment.Center, False, True, False)
            Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)

        End Try
    End Sub
#End Region

#Region "Controlador"
    Private Sub Controlador_Pesquisa_Concluida(sender As Object, e As Pesquisa_ConcluidaEventArgs) Handles Controlador.Pesquisa_Concluida
        ' The report opens in the completion callback of the overlay's hide, so it shows only
        ' after the overlay has gone, 300 ms later.
        Ocultar_Tela(Tela_Espera, 300, 0, True, Sub() Controlador.Abrir_Relatorio(), False, Nothing)
    End Sub
#End Region

    Private Sub Tela_Rel_Lucratividade_Venda_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Static lasts for the life of this instance. Loaded can fire again when the control is
        ' re-added to the visual tree, and the guard keeps the focus and default table from being
        ' reset each time.
        Static PrimeiraExecucao As Boolean = False

        If PrimeiraExecucao Then Exit Sub
        PrimeiraExecucao = True

        Text_Filial.Focus()

        ' The selected table defaults to the first entry in Controlador_Tabelas, using its Ordem.
        Controlador.Ordem_Tabela = Controlador.Controlador_Tabelas.FirstOrDefault.Ordem

    End Sub


End Class
