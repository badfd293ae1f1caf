' A WPF screen that collects the filters for an inventory report and prints it, using one
' Classe_Inventario_Relatorio controller as its DataContext. The magnifier events on the filter
' boxes each pass the box and its typed text to the matching Detalhe_* object of that controller.
' The supplier box instead opens a generic client/supplier search, and the chosen supplier's Ordem
' is written back into Controlador.Detalhe_Fornecedor. Printing, from the button or Ctrl+P, awaits
' the controller's inventory query. It opens the reports only when rows come back; otherwise, or
' on a validation error or failure, it shows a dialog.
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Markup
Imports JaltaRioControls

Partial Public Class Tela_Rel_Inventário
    Inherits JaltaRioTela_Acoplavel

    ''' <summary>
    ''' The bindings, every lookup handler and printing all read and write this one instance, so
    ''' filter values set by a lookup are the ones Pesquisar_Inventario sees.
    ''' </summary>
    Public WithEvents Controlador As New Classe_Inventario_Relatorio
    Dim Tempo As Decimal = 100

    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler stays attached; each supplier lookup
    ''' assigns a fresh instance here, and the Handles binding moves to it.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim _Tela_Espera As Espera_Circular = New Espera_Circular
    Public Sub New()
        InitializeComponent()
        ' Set after InitializeComponent, so the bindings declared in XAML resolve against
        ' Controlador.
        DataContext = Controlador


    End Sub

#Region "Eventos"
    Private Sub Tela_Rel_Inventário_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and reset to False for every key this screen does not
        ' consume, so only Ctrl+P and Escape stop routing here.
        e.Handled = True
        Dim Control As Boolean
        ' The bitmask test only checks that Control is among the pressed modifiers, so
        ' Ctrl+Shift+P also prints.
        Control = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Control Then
                    ' The shortcut obeys the button's enabled state, so Ctrl+P can never print
                    ' while the button is disabled.
                    If btnImprimir.IsEnabled Then
                        Imprimir()
                    End If
                Else
                    ' A plain P with no Control must keep routing so it can still be typed into
                    ' the focused field.
                    e.Handled = False
                End If
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

    Private Sub btnImprimir_Click(sender As Object, e As RoutedEventArgs) Handles btnImprimir.Click
        Imprimir()

    End Sub

    <DebuggerStepThrough>
    Private Async Sub Imprimir()
        Dim Msg As String
        Dim Num_Linhas As Integer
        ' The focused element is captured before the await so each dialog below can hand focus
        ' back to where the user was when printing started.
        Dim Foco As Object = Keyboard.FocusedElement

        Try
            ' Any Validacao exception raised during the query lands in the Catch blocks below; the
            ' returned row count decides between opening the reports and warning.
            Num_Linhas = Await Controlador.Pesquisar_Inventario
            ' A count of zero or less skips the reports; e.g. filters that match no items give 0
            ' and the warning below.
            If Num_Linhas > 0 Then
                Controlador.Abrir_Relatorios()
                Relatorio.Retorno_Foco = btnImprimir
            Else
                Msg = "Não foi possivel exportar para o Excel " + vbCrLf + "Número de registros igual a zero"
                ' After the await the code resumes on the UI thread, so Dispatcher.Invoke runs the
                ' dialog creation synchronously there.
                Me.Dispatcher.Invoke(Sub()
                                         Dim Dialogo_Msg As New Dialogo(Tela_Raiz, Tela_Em_Si, "Atenção", Msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, False, "", True, False)
                                     End Sub)
            End If

        Catch ex As Validacao.Campo_Incorreto
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                 End Sub)
            ' Focus moves only after the dialog call returns, onto the first non-OK field of the
            ' control that the exception carries.
            ex.Controle.Focus_PrimeiroCampoForaPadraoNaoOK()
        Catch ex As Validacao.Campo_Corporate
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                 End Sub)
            ex.Controle.Focus_PrimeiroCampoForaPadraoNaoOK()
        Catch ex As Exception
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Foco, Nothing, "", TextAlignment.Center, False, True, False)
                                 End Sub)
        End Try

    End Sub

    ''' <summary>
    ''' Each help popup is kept in a field so a second click while it is open does not stack another
    ''' copy.
    ''' </summary>
    Private HelpPopup As Ajuda_Rel_Inventario
    Private HelpRetroactivePopup As Ajuda_Rel_Inventario_Retroativo
    Private Sub B_Ajuda_Rel_Inventario_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Inventario.Click
        ' A new popup is built only when none exists yet or the last one is closed; clicks while
        ' it is open do nothing.
        If HelpPopup Is Nothing OrElse HelpPopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            HelpPopup = New Ajuda_Rel_Inventario
            HelpPopup.Mostrar(
                Me,
                B_Ajuda_Rel_Inventario,
                Nothing)
        End If
    End Sub

    Private Sub B_Ajuda_Rel_Inventario_Retroativo_Click(sender As Object, e As RoutedEventArgs) Handles B_Ajuda_Rel_Inventario_Retroativo.Click
        If HelpRetroactivePopup Is Nothing OrElse HelpRetroactivePopup.Situacao = JaltaRioPopup_Situacao.Fechado Then
            HelpRetroactivePopup = New Ajuda_Rel_Inventario_Retroativo
            HelpRetroactivePopup.Mostrar(
                Me,
                B_Ajuda_Rel_Inventario_Retroativo,
                Nothing)
        End If
    End Sub

    ''' <summary>
    ''' Each magnifier handler follows this pattern, passing the text box as the target and its
    ''' current text as the starting search.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa
        With Controlador.Detalhe_Fabricante
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Fabricantes - Busca", Text_Fabricante, Nothing, Text_Fabricante.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Moedas_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Moedas.Clicou_Lupa
        With Controlador.Detalhe_Moeda
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Moedas - Busca", Text_Moedas, Nothing, Text_Moedas.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        With Controlador.Detalhe_Classe
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Classes - Busca", Text_Classe, Nothing, Text_Classe.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Subclasse_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        With Controlador.Detalhe_SubClasse
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Subclasses - Busca", Text_Subclasse, Nothing, Text_Subclasse.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        With Controlador.Detalhe_Grupo
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Grupos - Busca", Text_Grupo, Nothing, Text_Grupo.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        With Controlador.Detalhe_Familia
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Famílias - Busca", Text_Familia, Nothing, Text_Familia.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    ''' <summary>
    ''' The search title follows the controller's configurable label; e.g. if Pesquisa1 is
    ''' "Coleção", the title is "Coleção - Busca".
    ''' </summary>
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        With Controlador.Detalhe_Pesquisa1
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, Controlador.Pesquisa1 + " - Busca", Text_Pesquisa1, Nothing, Text_Pesquisa1.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        With Controlador.Detalhe_Pesquisa2
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, Controlador.Pesquisa2 + " - Busca", Text_Pesquisa2, Nothing, Text_Pesquisa2.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        With Controlador.Detalhe_Pesquisa3
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, Controlador.Pesquisa3 + " - Busca", Text_Pesquisa3, Nothing, Text_Pesquisa3.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        With Controlador.Detalhe_Filial
            .Selecionar(Me.Tela_Raiz, Me.Tela_Em_Si, "Filiais - Busca", Text_Filial, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")

        End With
    End Sub

    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' The filter view is built fresh on every click, with its save and clear buttons hidden.
        Dim Tela As New CustomerSupplierSearchFilterView
        Tela.B_Gravar.Visibility = Visibility.Hidden
        Tela.B_Limpar.Visibility = Visibility.Hidden
        With Me
            ' The three layout names are offered in order, from simple to complete.
            ._Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(
                "Fornecedores - Busca",
                New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
                "Estilo_Expander_Busca_Movimento",
                "Estilo_Borda_Externa_Movimento",
                "Nome",
                Tela,
                Nothing,
                Nothing,
                False,
                False,
                Nothing,
                "",
                "Últimos Acessados",
                Nothing,
                True,
                Nothing,
                False,
                Ambiente.Versao_Shop.Padrao,
                New Classe_Cli_For(False, False),
                Nothing,
                Nothing,
                "",
                Nothing)

            ' The handler is attached to each new instance; it reads _Pesquisa_Cliente, which
            ' always points at the most recently opened search.
            AddHandler ._Pesquisa_Cliente.Alterou_Template, AddressOf OnSearchTemplateChanged
            ' Photos are fetched only in the complete layout; this sets the starting value, and
            ' OnSearchTemplateChanged keeps it in step afterwards.
            ._Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (._Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")

            ' The filter is reset before being narrowed, so settings from any earlier state do not
            ' leak into this lookup.
            With ._Pesquisa_Cliente.Controlador.Controlador_Filtro
                .Limpar_Propriedades()
                .Tipo_Cliente = False
                .Tipo_Comissionado = False
                .Tipo_Outros = False
                .Tipo_Revendedor = False
                ' Of the Tipo_* flags set here, only Tipo_Fornecedor is True, so only suppliers
                ' are listed.
                .Tipo_Fornecedor = True
                .Tipo_Funcionario = False

                ' Turning off the all-active/inactive option and setting Ativo restricts the list
                ' to active records.
                .Todos_Ativo_Inativo = False
                .Ativo = True

                .Registros_Pagina = 3
            End With

            ' The current text of Text_Fornecedor seeds the search, and the window gets 30-unit
            ' side and 25-unit top/bottom margins.
            ._Pesquisa_Cliente.Abrir_Selecao(Me.Tela_Raiz, Me.Tela_Em_Si, Me.Chk_N_Imprimir_Produtos_N_Tem_Preco, Text_Fornecedor.Text, New Thickness(30, 25, 30, 25), Text_Fornecedor, False, True, True, True, True)

        End With

    End Sub

    Private Sub OnSearchTemplateChanged(send As Object, Nome_Template As String)
        ' Runs each time the user switches layout, so photos load only while
        ' "Busca_Completa_CliFor" is shown.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
    End Sub

    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As S9_Classe_Dados.Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        ' A cancelled or empty selection leaves the previous supplier filter unchanged.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' The supplier's Ordem, not its name, is what the controller stores as the filter value.
        Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

    End Sub

    Private Sub Tela_Rel_Inventário_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method persists per instance, so the initial focus is set
        ' only on the first Loaded, even if the screen fires Loaded again after being re-docked.
        Static _isFocusSet As Boolean

        If _isFocusSet Then Exit Sub
        _isFocusSet = True

        cbo_Tabela.Focus()
    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the preview handled stops double-clicks on the control bar from reaching the
        ' bar's children.
        e.Handled = True
    End Sub

    Private Sub cbo_Tipo_Rel_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles cbo_Tipo_Rel.SelectionChanged
        ' Error messages on the screen are cleared only when Controlador.Verifica_Codigo_Normal is
        ' True; otherwise they remain after the report type changes.
        If Controlador.Verifica_Codigo_Normal Then Funcoes.Limpa_Mensagens_Erro(Me)

    End Sub
#End Region

End Class
