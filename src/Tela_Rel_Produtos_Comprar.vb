' A WPF screen for the products-to-buy report, bound to a Classe_Produtos_Comprar_Relatorio
' controller that holds the filter values and saves them. Each magnifier click on a filter text
' box hands the search to the matching detail selector on the controller. The supplier lookup
' works differently: it animates this screen to the size of a simple search screen and opens that
' search once the width animation ends. The search's Terminou_Pesquisa event shrinks the screen
' back and stores the chosen supplier. Ctrl+P saves the settings and then calls the print handler,
' and Escape closes the screen.
Imports System.Data.Entity
Imports System.Data.SqlClient
Imports S9_DirtyChecker
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Threading
Imports JaltaRioControls
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports S9_Funcoes.Dialogo
Imports S9_Excecao.Excecoes


Public Class Tela_Rel_Produtos_Comprar
    Inherits JaltaRioTela_Acoplavel
    ''' <summary>
    ''' The same instance becomes the DataContext in New, so the XAML bindings and
    ''' Gravar_Configuracoes work on one shared set of filter values.
    ''' </summary>
    Public WithEvents Controlador As Classe_Produtos_Comprar_Relatorio = New Classe_Produtos_Comprar_Relatorio
    ''' <summary>
    ''' The duration passed to every size animation and to the supplier search's fade-in.
    ''' </summary>
    Dim Tempo As Decimal = 100
#Region "Cliente"
    ''' <summary>
    ''' A new supplier search is created on every lookup click. Because the field is declared
    ''' WithEvents, assigning it moves the Handles wiring of Terminou_Pesquisa to the new instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)
    Dim Tela_Espera As S9_Funcoes.Espera_Circular
#End Region

#Region "Metodos Basicos"


    Public Sub New()
        InitializeComponent()
        ' Binding the controller here lets the XAML controls read and write the controller's
        ' filter properties directly.
        DataContext = Controlador

    End Sub
    ''' <summary>
    ''' Has no parameters, so Ctrl+P in the KeyDown handler can call it directly. sender is rebuilt
    ''' locally so that each error dialog can return focus to the print button.
    ''' </summary>
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Dim sender As Object = btnImprimir

        Try
            ' Finally resets the cursor on every path. Ocupado is also cleared in each Catch
            ' because the reset after Gravar_Configuracoes is skipped when that call throws.
            Me.Cursor = Cursors.AppStarting
            Ocupado = True

            ' The screen's choices are kept for the next time; the print handler (Botao_Imprimir) prints.
            Controlador.Gravar_Configuracoes(False)
            Ocupado = False

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            Me.Cursor = Cursors.Arrow
            Ocupado = False
            ' All three validation exceptions open a dialog titled "Atenção" with the exception's
            ' own message.
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, CallBack_Opcional:=Nothing, Controle_Foco:=sender)
        Catch ex As Validacao.Campo_Incorreto
            Me.Cursor = Cursors.Arrow
            Ocupado = False
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, CallBack_Opcional:=Nothing, Controle_Foco:=sender)
        Catch ex As Validacao.Campo_Corporate
            Me.Cursor = Cursors.Arrow
            Ocupado = False
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, CallBack_Opcional:=Nothing, Controle_Foco:=sender)
        Catch ex As Exception
            Me.Cursor = Cursors.Arrow
            Ocupado = False
            ' Any other failure uses the same dialog, but titled "Erro".
            Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, CallBack_Opcional:=Nothing, Controle_Foco:=sender)
        Finally
            Me.Cursor = Cursors.Arrow
        End Try
    End Sub
    ''' <summary>
    ''' Each magnifier handler passes its text box as the target and the box's current text as the
    ''' starting search term. The omitted argument takes the method's default.
    ''' </summary>
    Private Sub Text_Fabricante_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fabricante.Clicou_Lupa

        Controlador.Detalhe_Fabricante.Selecionar(Tela_Raiz, Tela_Em_Si, "Fabricantes - Busca", Text_Fabricante, , Text_Fabricante.Text)

    End Sub
    Private Sub Text_Classe_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Classe.Clicou_Lupa
        Controlador.Detalhe_Classe.Selecionar(Tela_Raiz, Tela_Em_Si, "Classes - Busca", Text_Classe, , Text_Classe.Text)
    End Sub
    Private Sub Text_Subclasse_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Subclasse.Clicou_Lupa
        Controlador.Detalhe_SubClasse.Selecionar(Tela_Raiz, Tela_Em_Si, "Subclasses - Busca", Text_Subclasse, , Text_Subclasse.Text)
    End Sub
    Private Sub Text_Grupo_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Grupo.Clicou_Lupa
        Controlador.Detalhe_Grupo.Selecionar(Tela_Raiz, Tela_Em_Si, "Grupos - Busca", Text_Grupo, , Text_Grupo.Text)
    End Sub
    Private Sub Text_Familia_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Familia.Clicou_Lupa
        Controlador.Detalhe_Familia.Selecionar(Tela_Raiz, Tela_Em_Si, "Famílias - Busca", Text_Familia, , Text_Familia.Text)
    End Sub
    Private Sub Text_Pesquisa1_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa1.Clicou_Lupa
        ' The window titles for the three free search fields come from the controller's Pesquisa1
        ' to Pesquisa3 values rather than from fixed text.
        Controlador.Detalhe_Pesquisa1.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa1 & " - Busca", Text_Pesquisa1, , Text_Pesquisa1.Text)
    End Sub
    Private Sub Text_Pesquisa2_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa2.Clicou_Lupa
        Controlador.Detalhe_Pesquisa2.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa2 & " - Busca", Text_Pesquisa2, , Text_Pesquisa2.Text)
    End Sub
    Private Sub Text_Pesquisa3_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Pesquisa3.Clicou_Lupa
        Controlador.Detalhe_Pesquisa3.Selecionar(Tela_Raiz, Tela_Em_Si, Controlador.Pesquisa3 & " - Busca", Text_Pesquisa3, , Text_Pesquisa3.Text)
    End Sub
    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Filial.Clicou_Lupa
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Filial, , Text_Filial.Text)
    End Sub
    Private Sub Text_Fornecedor_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Fornecedor.Clicou_Lupa
        ' Unlike the other lookups, the supplier search is built here with three layout templates
        ' and a filter view of its own.
        Dim Filtro_Busca_Simples As New CustomerSupplierSearchFilterView

        ' Hides the save and clear buttons on the filter view used by this search.
        Filtro_Busca_Simples.B_Gravar.Visibility = Visibility.Hidden
        Filtro_Busca_Simples.B_Limpar.Visibility = Visibility.Hidden

        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Fornecedores - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"},
           "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", Filtro_Busca_Simples, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados",
           Nothing, True, Nothing, False, S9_Ambiente.Ambiente.Versao_Shop.Geral, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)

        ' Photo loading is on only while the full layout is shown. The handler keeps it in step
        ' whenever the template changes, and the next line sets the state for the layout the
        ' search opens with.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send, Nome_Template) _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (Nome_Template = "Busca_Completa_CliFor")
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = (_Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor")
        With _Pesquisa_Cliente.Controlador.Controlador_Filtro

            ' Clears the filter first, so the flags below are the only restrictions: suppliers
            ' only, other party types off.
            .Limpar_Propriedades()


            .Tipo_Cliente = False
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False

            ''''Apenas Fornecedor ''''
            .Tipo_Fornecedor = True

            'Somente Ativos
            .Tipo_Funcionario = False
            .Todos_Ativo_Inativo = False
            .Ativo = True

            ' The search shows three records per page.
            .Registros_Pagina = 3


        End With

        ' These minimum sizes are the targets of the grow animations below.
        _Pesquisa_Cliente.MinHeight = 400
        _Pesquisa_Cliente.MinWidth = 700

        ' Captured into locals for use by the animation completion lambdas.
        Dim Janela_Pai As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        ' Height and width animate in parallel, both lasting Tempo. The host window is resized
        ' only when it is a JaltaRioJanela_Host.
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Elemento, Elemento.ActualHeight, _Pesquisa_Cliente.MinHeight, Nothing, Tempo, 0, New S9_Funcoes.Animacoes.Opacidade_CallBack(Sub()
                                                                                                                                                                               Elemento.Height = _Pesquisa_Cliente.MinHeight
                                                                                                                                                                               If TypeOf Janela_Pai Is JaltaRioJanela_Host Then Janela_Pai.Width = _Pesquisa_Cliente.MinWidth
                                                                                                                                                                           End Sub), False)
        ' The search opens only when the width animation completes. It starts at opacity 0, is
        ' opened on the supplier text box with its current text, and then fades in over Tempo.
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Elemento, Elemento.ActualWidth, _Pesquisa_Cliente.MinWidth, Nothing, Tempo, 0, New S9_Funcoes.Animacoes.Opacidade_CallBack(Sub()
                                                                                                                                                                               _Pesquisa_Cliente.Opacity = 0
                                                                                                                                                                               _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Chk_Imprimir_Codigo_Fornec_Grade, Text_Fornecedor.Text, New Thickness(10, 50, 10, 50), Text_Fornecedor, False, True, True, True, True)
                                                                                                                                                                               JaltaRio_Funcoes.Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, Tempo, 0, Nothing, True)
                                                                                                                                                                               Elemento.Width = _Pesquisa_Cliente.MinWidth
                                                                                                                                                                               If TypeOf Janela_Pai Is JaltaRioJanela_Host Then Janela_Pai.Height = _Pesquisa_Cliente.MinHeight
                                                                                                                                                                           End Sub), False)


    End Sub
    ''' <summary>
    ''' The screen is shrunk back to Tela_Raiz's minimum size before the cancel check, so it returns
    ''' to that size whether or not a supplier was picked.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(ByVal Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa
        Dim Janela_Pai As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me
        S9_Funcoes.Modulo_Animacoes.Animar_Altura(Elemento, Elemento.ActualHeight, Tela_Raiz.MinHeight, Nothing, Tempo, 0, New S9_Funcoes.Animacoes.Opacidade_CallBack(Sub() Elemento.Height = Tela_Raiz.MinHeight), True)
        S9_Funcoes.Modulo_Animacoes.Animar_Largura(Elemento, Elemento.ActualWidth, Tela_Raiz.MinWidth, Nothing, Tempo, 0, New S9_Funcoes.Animacoes.Opacidade_CallBack(Sub() Elemento.Width = Tela_Raiz.MinWidth), True)

        ' On cancel or an empty selection nothing is stored, and the supplier chosen earlier stays
        ' in Detalhe_Fornecedor.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' Only the Ordem of the chosen supplier is kept, as the value the controller saves.
        Controlador.Detalhe_Fornecedor.Valor_Salvar = CType(Entidade_Selecionada, Cli_For).Ordem

    End Sub


#End Region


    ''' <summary>
    ''' e.Handled starts True and is set back to False in each branch that does not consume the key,
    ''' so only Ctrl+P and Escape are swallowed.
    ''' </summary>
    Private Sub Tela_Rel_Produtos_Comprar_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Dim Controle_Pressionado As Boolean
        e.Handled = True

        ' Masking with Control makes Ctrl+Shift+P count as Ctrl+P too.
        Controle_Pressionado = If((Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control, True, False)

        Select Case e.Key
            Case Key.P
                If Controle_Pressionado Then
                    ' With the print button disabled, Ctrl+P is still swallowed but nothing
                    ' happens.
                    If btnImprimir.IsEnabled Then

                        ' Settings are saved before the print handler runs. An error in the save
                        ' shows its dialog, and printing still follows.
                        btnImprimir_Click()
                        Botao_Imprimir(btnImprimir, Nothing)
                    End If
                Else
                    e.Handled = False
                End If

            Case Key.Escape
                Botoes_Controle_Tela.Fechar()

            Case Else
                e.Handled = False
        End Select
    End Sub
    ''' <summary>
    ''' While the screen is not docked (Acoplado False), marking the event handled stops
    ''' double-clicks on the control bar from routing any further.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        If Acoplado = False Then
            e.Handled = True
        Else
            e.Handled = False
        End If
    End Sub

    Private Sub Tela_Rel_Produtos_Comprar_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the element re-enters the visual tree. The static flag limits
        ' the initial focus on Text_Filial to the first load.
        Static _isLoaded As Boolean
        If _isLoaded Then Exit Sub
        _isLoaded = True
        Text_Filial.Focus()
    End Sub
#Region "Mostrar a Coluna Vendas mês a mês"
    ''' <summary>
    ''' Changing the end date clears the start picker's error and warning, but only when an error
    ''' message is present.
    ''' </summary>
    Private Sub Dtp_Ate_Data_Selecionada_Changed(sender As Object, e As System.Windows.RoutedEventArgs) Handles Dtp_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Dtp_De.Mensagem_Erro) Then
            Dtp_De.Mensagem_Erro = ""
            Dtp_De.Mensagem_Atencao = ""
        End If
    End Sub
#End Region
    ''' <summary>
    ''' The same clearing rule, applied to the order-date range.
    ''' </summary>
    Private Sub Pedidos_Data_Ate_Data_Selecionada_Changed(sender As Object, e As System.Windows.RoutedEventArgs) Handles Pedidos_Data_Ate.Data_Selecionada_Changed
        If Not String.IsNullOrEmpty(Pedidos_Data_De.Mensagem_Erro) Then
            Pedidos_Data_De.Mensagem_Erro = ""
            Pedidos_Data_De.Mensagem_Atencao = ""
        End If
    End Sub
    ''' <summary>
    ''' Handles only Unchecked: turning the option off clears the messages on both order-date
    ''' pickers.
    ''' </summary>
    Private Sub Chk_Mostrar_Pedidos_Feitos_Checked() Handles Chk_Mostrar_Pedidos_Feitos.Unchecked
        Pedidos_Data_De.Mensagem_Erro = ""
        Pedidos_Data_De.Mensagem_Atencao = ""

        Pedidos_Data_Ate.Mensagem_Erro = ""
        Pedidos_Data_Ate.Mensagem_Atencao = ""
    End Sub
    ''' <summary>
    ''' Handles only Unchecked: turning the sales column off clears the messages on both sales-date
    ''' pickers.
    ''' </summary>
    Private Sub Chk_Mostrar_Coluna_Vendas_Checked() Handles Chk_Mostrar_Coluna_Vendas.Unchecked
        Dtp_De.Mensagem_Erro = ""
        Dtp_De.Mensagem_Atencao = ""

        Dtp_Ate.Mensagem_Erro = ""
        Dtp_Ate.Mensagem_Atencao = ""
    End Sub
    ''' <summary>
    ''' Fires on MouseUp. The static popup is replaced and shown only when none exists or the
    ''' previous one closed with animation, so repeated clicks while it is open do not stack popups.
    ''' </summary>
    Private Sub B_Ajuda_Rela_Produtos_Comprar_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles B_Ajuda_Rela_Produtos_Comprar.MouseUp
        Static _relatorioHelp As Ajuda_Relatorio_Produtos_Comprar
        If _relatorioHelp Is Nothing OrElse _relatorioHelp.Situacao = JaltaRioPopup_Situacao.Fechado_com_animacao Then
            _relatorioHelp = New Ajuda_Relatorio_Produtos_Comprar
            _relatorioHelp.Mostrar(Me, B_Ajuda_Rela_Produtos_Comprar, Nothing)
        End If

    End Sub
    Private Sub B_Ajuda_Itens_Estq_Abaixo_Ideal_MouseEnter(sender As Object, e As Input.MouseEventArgs) Handles B_Ajuda_Itens_Estq_Abaixo_Ideal.MouseUp
        ' Uses the same replacement rule, but the static starts as an already-created instance
        ' rather than Nothing.
        Static _estoqueHelp As New Ajuda_Estoque_Ideal
        If _estoqueHelp Is Nothing OrElse _estoqueHelp.Situacao = JaltaRioPopup_Situacao.Fechado_com_animacao Then
            _estoqueHelp = New Ajuda_Estoque_Ideal
            _estoqueHelp.Mostrar(Me, B_Ajuda_Itens_Estq_Abaixo_Ideal, Nothing)
        End If

    End Sub
End Class
