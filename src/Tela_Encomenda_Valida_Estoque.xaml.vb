' Runs a WPF screen where the user picks a branch, a supplier and a client before checking stock
' for an order. Lookups open from the magnifier-click events on the code boxes. Each lookup widens
' and heightens the screen with animations, and the matching handlers shrink it back to
' Tela_Raiz's minimum size. A lazily created Classe_Movimento_Encomenda_Estoque becomes the
' DataContext on first load. The supplier and client lookups share a single Tela_Busca_Simples
' field, and its Terminou_Pesquisa handler writes the picked entity into the controller. The
' branch lookup goes through the controller's Detalhe_Filial instead.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Recursos
Imports S9_Utilitarios_Dados
Imports JaltaRio_Funcoes

Public Class Tela_Encomenda_Valida_Estoque
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region "Propriedades"

    ''' <summary>
    ''' Hides the base member with Overloads, so this fixed value is seen only through this class's
    ''' type; F1 passes it to the help lookup.
    ''' </summary>
    Public Overloads ReadOnly Property Tela_Enum As Enumerador.Tela_Origem_Logs
        Get
            Return Enumerador.Tela_Origem_Logs.Tela_Encomenda_Valida_Estoque
        End Get
    End Property
    ''' <summary>
    ''' Definição do tempo para animação da tela de busca.
    ''' </summary>
    Private _Tempo As Decimal = 100

    ''' <summary>
    ''' The search handlers below read this field directly rather than through
    ''' Controlador_Encomenda, so they depend on the property having been read first, which the
    ''' Loaded handler does.
    ''' </summary>
    Private WithEvents _Controlador_Encomendas As Classe_Movimento_Encomenda_Estoque


    ''' <summary>
    ''' A new instance is assigned on every supplier or client lookup; because the field is
    ''' WithEvents, Terminou_Pesquisa is handled only for the instance assigned last.
    ''' </summary>
    Private WithEvents _Pesquisa_Fornecedor As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)

#End Region

#Region "Controles do Usuário"

    ''' <summary>
    ''' Creates the controller on first access and returns the same instance afterward, so the
    ''' DataContext and the event handlers share one object.
    ''' </summary>
    Public ReadOnly Property Controlador_Encomenda() As Classe_Movimento_Encomenda_Estoque
        Get
            If _Controlador_Encomendas Is Nothing Then
                _Controlador_Encomendas = New Classe_Movimento_Encomenda_Estoque
            End If

            Return _Controlador_Encomendas
        End Get
    End Property

    ''' <summary>
    ''' WPF can raise Loaded again when the element re-enters the visual tree; this flag limits the
    ''' setup to the first time.
    ''' </summary>
    Private _hasLoaded As Boolean

    Private Sub Tela_Encomenda_Valida_Estoque_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        If _hasLoaded Then
            Exit Sub
        End If

        _hasLoaded = True

        DataContext = Controlador_Encomenda

        ' Initial focus goes to the branch code only when Corporate is enabled; otherwise it
        ' starts on the validate button.
        If Ambiente.Seguranca.Habilita_Corporate Then
            TextBox_Filial_Codigo.Focus()
        Else
            Button_Valida_Estoque.Focus()
        End If
    End Sub

#End Region

#Region "Rotinas de Preenchimento"

#Region "Visualização"

#End Region

#End Region

#Region "Funcionalidades da Tela"

    Private Async Sub Valida_Estoque_Encomenda()

    End Sub

#End Region

#Region "Botões"

#End Region

#Region "Eventos"

#Region "Cliques"

    Private Sub TextBox_Filial_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Filial_Codigo.Clicou_Lupa
        Dim Colunas As String() = {"Nome", "Código"}

        ' TextBox_Fornecedor_Codigo is handed to the branch lookup, and the fornecedor lookup in
        ' turn hands on TextBox_Cliente_Codigo, which hands on the validate button, so each search
        ' passes focus along to the next field.
        _Controlador_Encomendas.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_em_Si, "Filiais - Busca", TextBox_Fornecedor_Codigo, , TextBox_Filial_Codigo.Text, Colunas_Visiveis:=Colunas, Margens_Topo_Base:=New Thickness(70, 10, 70, 10), Control_Foco_Cancelamento:=TextBox_Filial_Codigo)

        ' Finds the branch search screen among Tela_Raiz's children by exact type, so a subclass
        ' would not match. If none is present, no resize handlers are attached.
        Dim Tela_Busca As Tela_Busca_Basicos(Of Filiais, Filiais) = (From Telas In Tela_Raiz.Children _
                                                                     Where Telas.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais)) _
                                                                     Select Telas).FirstOrDefault

        If Tela_Busca IsNot Nothing Then
            Dim HostWindow As Window = Janela_Responsavel
            Dim Screen As FrameworkElement = Me
            ' Target size is a fixed 650 by 250 plus the search screen's padding; with padding of
            ' 70,10,70,10 this gives a width of 790 and a height of 270.
            Dim ExpandedHeight As Decimal = 250 + (Tela_Busca.Padding.Top + Tela_Busca.Padding.Bottom)
            Dim ExpandedWidth As Decimal = 650 + (Tela_Busca.Padding.Right + Tela_Busca.Padding.Left)

            With Tela_Busca
                ' When the search screen unloads, the screen animates from its current size back
                ' to Tela_Raiz's minimum, and the final value is set explicitly in the completion
                ' callback.
                AddHandler .Unloaded, Sub()
                                          Animar_Altura(Screen, CInt(Screen.ActualHeight), CInt(Tela_Raiz.MinHeight), , 100, 0, Sub()
                                                                                                                                  Screen.Height = Tela_Raiz.MinHeight
                                                                                                                              End Sub, True)
                                          Animar_Largura(Screen, CInt(Screen.ActualWidth), CInt(Tela_Raiz.MinWidth), , 100, 0, Sub()
                                                                                                                                Screen.Width = Tela_Raiz.MinWidth
                                                                                                                            End Sub, True)
                                      End Sub

                ' When the search screen loads, the screen grows from its current actual size to
                ' the expanded size over 100 units of time.
                AddHandler .Loaded, Sub()
                                        Animar_Altura(Screen, CInt(Screen.ActualHeight), CInt(ExpandedHeight), , 100, 0, Sub()
                                                                                                                          Screen.Height = CDbl(ExpandedHeight)
                                                                                                                          ' The host window is resized only when it is a
                                                                                                                          ' JaltaRioJanela_Host; any other window keeps its
                                                                                                                          ' size.
                                                                                                                          If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                              HostWindow.Width = CDbl(ExpandedWidth)
                                                                                                                          End If
                                                                                                                      End Sub, False)
                                        Animar_Largura(Screen, CInt(Screen.ActualWidth), CInt(ExpandedWidth), , 100, 0, Sub()
                                                                                                                         Screen.Width = CDbl(ExpandedWidth)
                                                                                                                         If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                                             HostWindow.Height = CDbl(ExpandedHeight)
                                                                                                                         End If
                                                                                                                     End Sub, False)
                                    End Sub
            End With
        End If
    End Sub

    Private Sub TextBox_Fornecedor_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Fornecedor_Codigo.Clicou_Lupa
        Prepara_Fornecedor_Cliente(TextBox_Cliente_Codigo, TextBox_Fornecedor_Codigo.Text, TextBox_Fornecedor_Codigo)
    End Sub

    Private Sub TextBox_Cliente_Codigo_Clicou_Lupa(sender As Object, e As JaltaRioControls.Clicou_LupaEventArgs) Handles TextBox_Cliente_Codigo.Clicou_Lupa
        Prepara_Fornecedor_Cliente(Button_Valida_Estoque, TextBox_Cliente_Codigo.Text, TextBox_Cliente_Codigo, False)
    End Sub

    Private Sub Prepara_Fornecedor_Cliente(ByVal Retorno_Foco As Control, ByVal Texto_Inicial As String, ByVal Retorno_Foco_Cancelamento As Control, Optional ByVal Fornecedor As Boolean = True)
        ' IIf returns Object, which & turns into the title text "Fornecedores - Busca" or
        ' "Clientes - Busca". The three names are the layouts the search can switch between.
        _Pesquisa_Fornecedor = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)(IIf(Fornecedor = True, "Fornecedores", "Clientes") & " - Busca", New String() {"Busca_Simples_CliFor", "Busca_Media_CliFor", "Busca_Completa_CliFor"}, "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView, Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Normal, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Switching layout later always turns photo search on, even when it started off.
        AddHandler _Pesquisa_Fornecedor.Alterou_Template, Sub()
                                                              _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = True
                                                          End Sub

        ' Photos are searched from the start only when the initial layout is the complete one.
        _Pesquisa_Fornecedor.Controlador.Pesquisar_Fotos = (_Pesquisa_Fornecedor.Layout_Inicial = "Busca_Completa_CliFor")

        With _Pesquisa_Fornecedor.Controlador.Controlador_Filtro
            ' The filter is cleared before use, so nothing left over from an earlier search
            ' carries into this one. Exactly one of Tipo_Cliente and Tipo_Fornecedor ends up True.
            .Limpar_Propriedades()

            .Tipo_Cliente = Not Fornecedor
            .Tipo_Comissionado = False
            .Tipo_Outros = False
            .Tipo_Revendedor = False
            .Tipo_Fornecedor = Fornecedor
            .Tipo_Funcionario = False

            .Ativo = True
            ' Only active records are listed, three per page.
            .Registros_Pagina = 3
        End With

        ' These minimums also serve as the target size the screen animates to before the search
        ' opens.
        _Pesquisa_Fornecedor.MinHeight = 532
        _Pesquisa_Fornecedor.MinWidth = 908

        Dim HostWindow As Window = Janela_Responsavel
        Dim Panel As FrameworkElement = Me

        ' The height animation's callback fixes the final height. For a JaltaRioJanela_Host it
        ' also sets the host window's width.
        Animar_Altura(Panel, CInt(Panel.ActualHeight), CInt(_Pesquisa_Fornecedor.MinHeight), , _Tempo, 0, Sub()
                                                                                                           Panel.Height = _Pesquisa_Fornecedor.MinHeight
                                                                                                           If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                               HostWindow.Width = _Pesquisa_Fornecedor.MinWidth
                                                                                                           End If
                                                                                                       End Sub, False)
        ' The search is opened only when the width animation completes. It is set to opacity 0
        ' first and then shown through Exibir with the same _Tempo.
        Animar_Largura(Panel, CInt(Panel.ActualWidth), CInt(_Pesquisa_Fornecedor.MinWidth), , _Tempo, 0, Sub()
                                                                                                          _Pesquisa_Fornecedor.Opacity = 0
                                                                                                          _Pesquisa_Fornecedor.Abrir_Selecao(Tela_Raiz, Tela_em_Si, Retorno_Foco, Texto_Inicial, New Thickness(30, 25, 30, 25), Retorno_Foco_Cancelamento, False, Botoes_Controle_Tela.Mostrar_Chanfro, True, True, True)
                                                                                                          _Pesquisa_Fornecedor.Exibir(_Tempo, 0, Nothing, True)
                                                                                                          Panel.Width = _Pesquisa_Fornecedor.MinWidth
                                                                                                          If TypeOf HostWindow Is JaltaRioControls.JaltaRioJanela_Host Then
                                                                                                              HostWindow.Height = _Pesquisa_Fornecedor.MinHeight
                                                                                                          End If
                                                                                                      End Sub, False)
    End Sub

    ''' <summary>
    ''' Handles the end of both supplier and client searches, since both use the same field.
    ''' </summary>
    Private Sub _Pesquisa_Fornecedor_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Fornecedor.Terminou_Pesquisa
        Dim HostWindow As Window = Janela_Responsavel
        Dim Panel As FrameworkElement = Me

        ' The screen shrinks back before Cancelado is checked, so it returns to Tela_Raiz's
        ' minimum size whether or not something was picked.
        Animar_Altura(Panel, CInt(Panel.ActualHeight), CInt(Tela_Raiz.MinHeight), , _Tempo, 0, Sub()
                                                                                                Panel.Height = Tela_Raiz.MinHeight
                                                                                            End Sub, True)
        Animar_Largura(Panel, CInt(Panel.ActualWidth), CInt(Tela_Raiz.MinWidth), , _Tempo, 0, Sub()
                                                                                               Panel.Width = Tela_Raiz.MinWidth
                                                                                           End Sub, True)

        If Cancelado = True Then
            Exit Sub
        End If

        ' Tipo_Cliente was set to Not Fornecedor when the search was prepared, so a client search
        ' fills Detalhe_Cli_For and a supplier search fills Detalhe_Fornecedor.
        If _Pesquisa_Fornecedor.Controlador.Controlador_Filtro.Tipo_Cliente Then
            With _Controlador_Encomendas
                ' Codigo, Ordem and Nome go into Valor_Chave, Valor_Salvar and Valor_Detalhe while
                ' Desabilita_Buscas is raised, and the flag is lowered only after all three are
                ' written.
                .Detalhe_Cli_For.Desabilita_Buscas = True
                .Detalhe_Cli_For.Valor_Chave = Entidade_Selecionada.Codigo
                .Detalhe_Cli_For.Valor_Salvar = Entidade_Selecionada.Ordem
                .Detalhe_Cli_For.Valor_Detalhe = Entidade_Selecionada.Nome
                .Detalhe_Cli_For.Desabilita_Buscas = False
            End With
        Else
            With _Controlador_Encomendas
                .Detalhe_Fornecedor.Desabilita_Buscas = True
                .Detalhe_Fornecedor.Valor_Chave = Entidade_Selecionada.Codigo
                .Detalhe_Fornecedor.Valor_Salvar = Entidade_Selecionada.Ordem
                .Detalhe_Fornecedor.Valor_Detalhe = Entidade_Selecionada.Nome
                .Detalhe_Fornecedor.Desabilita_Buscas = False
            End With
        End If
    End Sub

#End Region

#Region "Teclado"

    Private Sub Tela_Encomenda_Valida_Estoque_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released in Case Else, so F1, F2 and Escape are
        ' consumed even when the button or control bar is disabled and nothing runs.
        e.Handled = True

        Select Case e.Key
            Case Key.F1
                S9_Utilitarios_Dados.Arquivos_Ajuda.Abrir_Ajuda(Tela_Enum)
            Case Key.F2
                ' F2 moves focus to the validate button before invoking its click handler, and
                ' only while the button is enabled.
                If Button_Valida_Estoque.IsEnabled Then
                    Button_Valida_Estoque.Focus()
                    Button_Valida_Estoque_Click(sender, e)
                End If
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled Then
                    Botoes_Controle_Tela.Fechar()
                End If
            Case Else
                e.Handled = False
        End Select
    End Sub

    ''' <summary>
    ''' Double clicks on the control bar are swallowed in the preview phase, so they never reach the
    ''' bar's own controls.
    ''' </summary>
    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        e.Handled = True
    End Sub

#End Region

#End Region

#Region "Popups"

    Private _helpPopup As Ajuda_Verificacao_Estoque

    Private Sub B_Ajuda_Verificacao_Estoque_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Verificacao_Estoque.MouseUp
        ' A new help popup is created only when none exists or the last one is closed, so repeated
        ' clicks never stack popups.
        If _helpPopup Is Nothing OrElse _helpPopup.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            _helpPopup = New Ajuda_Verificacao_Estoque
            _helpPopup.Mostrar(Me, B_Ajuda_Verificacao_Estoque)
        End If
    End Sub

#End Region

End Class
