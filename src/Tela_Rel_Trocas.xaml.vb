' Drives a dockable WPF screen that prints a report through a Classe_Trocas_Relatorios controller,
' which is also the screen's DataContext. The print button and Ctrl+P both call the controller's
' Pesquisar_Trocas. Validation and permission exceptions from that call become dialogs and error
' messages on the matching fields. The magnifier on the client field and the one on the branch
' field each open a search panel. While a panel is open the screen animates to the panel's size,
' then animates back to Tela_Raiz's minimum size when the panel finishes or unloads. Escape closes
' the screen.
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Ambiente
Imports System.Windows.Shell
Imports S9_Utilitarios_Dados
Imports S9_Classes
Imports System.Windows.TextAlignment
Imports JaltaRio_Funcoes
Imports S9_Excecao

Public Class Tela_Rel_Trocas
    Inherits JaltaRioTela_Acoplavel

#Region "Variáveis Normais"
    ''' <summary>
    ''' Assigned once in the constructor and used as the DataContext, so bindings on the screen and
    ''' the code below share the same controller state.
    ''' </summary>
    Public WithEvents Controlador As Classe_Trocas_Relatorios
    ''' <summary>
    ''' Replaced on every client magnifier click. Because the field is WithEvents, the
    ''' Terminou_Pesquisa handler follows each new instance when it is assigned.
    ''' </summary>
    Private WithEvents _Pesquisa_Cliente As Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, S9_Classes.Classe_Cli_For, Tela_Cli_For)
    ''' <summary>
    ''' Duration for the client search animations, converted with CInt. The branch search handlers
    ''' pass a literal 100 instead of this field.
    ''' </summary>
    Dim Tempo As Decimal = 100
#End Region

#Region "Conteudo"

#Region "Procedimento Construtor"
    Public Sub New()
        'Construtor da Classe
        MyBase.New()
        ' Chamada de Métodos de Inicialização
        InitializeComponent()
        Controlador = New Classe_Trocas_Relatorios
        ' Set after InitializeComponent, so the controls already exist when the DataContext is
        ' applied.
        Me.DataContext = Controlador
    End Sub
#End Region


#Region "Botão Imprimir"
    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        ' Default element passed to the dialogs. A required-field failure replaces it with the
        ' offending field.
        Dim Controle As Object = btnImprimir
        Try
            ' The log entry below is written only if this call returns without throwing.
            Controlador.Pesquisar_Trocas()
            Dim Mensagem_Log As String = "Imprimiu relatório"
            S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Movimento, S9_Classe_Dados.Util.Log.[Enum].Telas.Rel_Trocas, S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Imprimir, Mensagem_Log)
        Catch exc_Vazios As S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco
            ' Matching is by exact field-name string. Any other name leaves no field error set and
            ' keeps Controle as the button.
            Select Case exc_Vazios.Nome_Campo
                Case "Filial"
                    Text_Filial.Mensagem_Erro = exc_Vazios.Message
                    Controle = Text_Filial
                Case "Data Inicial"
                    Dtp_Inicial.Mensagem_Erro = exc_Vazios.Message
                    Controle = Dtp_Inicial
                Case "Data Final"
                    Dtp_Final.Mensagem_Erro = exc_Vazios.Message
                    Controle = Dtp_Final
            End Select
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exc_Vazios.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequena, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        Catch exc_Permissao As S9_Excecao.Excecoes.Permissao.Relatorio_Exclusivo_Corporate
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", exc_Permissao.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequena, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        Catch ex As Exception
            ' Every other failure is shown with the title "Erro" and focuses the print button.
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequena, Nothing, Controle, Nothing, "", TextAlignment.Center, False, True, False)
        End Try
    End Sub

#End Region


#Region "Cliente"

#Region "Buscar Cliente"
    Private Sub Text_Cliente_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Text_Cliente.Clicou_Lupa
        ' A new search panel is built on each click. It offers three templates, restricts results
        ' to customers, and seeds the search text with Text_Cliente's current text.
        _Pesquisa_Cliente = New Tela_Busca_Simples(Of S9DbContext, Cli_For, Cli_For_Movimento, Classe_Cli_For, Tela_Cli_For)("Clientes - Busca", New String() _
                            {"Busca_Simples_CliFor", "Busca_Media_CliFor",
                  "Busca_Completa_CliFor"},
                  "Estilo_Expander_Busca_Movimento", "Estilo_Borda_Externa_Movimento", "Nome", New CustomerSupplierSearchFilterView(), Nothing, Nothing, False, False, Nothing, "", "Últimos Acessados", Nothing, True, Nothing, False, Ambiente.Versao_Shop.Padrao, New Classe_Cli_For(False, False), Nothing, Nothing, "", Nothing)
        ' Photo searching is turned on only while the full template is chosen. Switching to any
        ' other template turns it off again.
        AddHandler _Pesquisa_Cliente.Alterou_Template, Sub(send As Object, Nome_Template As String)
                                                           _Pesquisa_Cliente.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_CliFor"
                                                       End Sub

        ' Parsed as Pesquisar_Fotos = (Layout_Inicial = "Busca_Completa_CliFor"). It covers the
        ' template shown first, before any Alterou_Template event.
        _Pesquisa_Cliente.Controlador.Pesquisar_Fotos =
            _Pesquisa_Cliente.Layout_Inicial = "Busca_Completa_CliFor"
        Dim Extra = _Pesquisa_Cliente.Controlador.Controlador_Filtro
        ' The filter is cleared first, so no flag left from earlier use survives. The result is
        ' active customers only, three records per page.
        Extra.Limpar_Propriedades()
        Extra.Tipo_Cliente = True
        Extra.Tipo_Comissionado = False
        Extra.Tipo_Outros = False
        Extra.Tipo_Revendedor = False
        Extra.Tipo_Fornecedor = False
        Extra.Tipo_Funcionario = False
        Extra.Todos_Ativo_Inativo = False
        Extra.Ativo = True
        Extra.Registros_Pagina = 3
        ' These minimums are the targets of both animations below and the final screen size. The
        ' screen grows to 908 wide by 532 high whatever size it had before.
        _Pesquisa_Cliente.MinHeight = 532
        _Pesquisa_Cliente.MinWidth = 908

        Dim JanelaAnimacao As Window = Janela_Responsavel
        Dim TelaAnimacao As FrameworkElement = Me
        ' The height and width animations start together. Each lasts Tempo and ends in its own
        ' callback.
        Animar_Altura(TelaAnimacao, CInt(TelaAnimacao.ActualHeight), CInt(_Pesquisa_Cliente.MinHeight), Nothing, CInt(Tempo), 0,
                      Sub()
                          TelaAnimacao.Height = _Pesquisa_Cliente.MinHeight
                          ' Only a JaltaRioJanela_Host window is resized. The height callback sets
                          ' its width and the width callback sets its height.
                          If TypeOf JanelaAnimacao Is JaltaRioJanela_Host Then
                              JanelaAnimacao.Width = _Pesquisa_Cliente.MinWidth
                          End If
                      End Sub, False)
        ' The panel is opened inside the width callback at opacity 0 and then faded in. It
        ' therefore appears only after the screen has widened.
        Animar_Largura(TelaAnimacao, CInt(TelaAnimacao.ActualWidth), CInt(_Pesquisa_Cliente.MinWidth), Nothing, CInt(Tempo), 0,
                       Sub()
                           _Pesquisa_Cliente.Opacity = 0
                           _Pesquisa_Cliente.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Dtp_Inicial, Text_Cliente.Text, New Thickness(10, 10, 10, 10), Text_Cliente, False, True, True, True, True)
                           Extensoes_Opacidade.Exibir(_Pesquisa_Cliente, CInt(Tempo), 0, Nothing, True)
                           TelaAnimacao.Width = _Pesquisa_Cliente.MinWidth
                           If TypeOf JanelaAnimacao Is JaltaRioJanela_Host Then
                               JanelaAnimacao.Height = _Pesquisa_Cliente.MinHeight
                           End If
                       End Sub, False)
    End Sub

    ''' <summary>
    ''' The screen shrinks back to Tela_Raiz's minimum size before the cancel check, so the size is
    ''' restored on cancel too.
    ''' </summary>
    Private Sub _Pesquisa_Cliente_Terminou_Pesquisa(Cancelado As Boolean, Entidade_Selecionada As Cli_For_Movimento) Handles _Pesquisa_Cliente.Terminou_Pesquisa

        Dim TelaAnimacao As FrameworkElement = Me
        Animar_Altura(TelaAnimacao, CInt(TelaAnimacao.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0,
                      Sub()
                          TelaAnimacao.Height = Tela_Raiz.MinHeight
                      End Sub, True)
        Animar_Largura(TelaAnimacao, CInt(TelaAnimacao.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0,
                       Sub()
                           TelaAnimacao.Width = Tela_Raiz.MinWidth
                       End Sub, True)

        ' If the search was cancelled or nothing was selected, the detail control keeps its
        ' previous values.
        If Cancelado Or Entidade_Selecionada Is Nothing Then Exit Sub

        ' The three values are written while Desabilita_Buscas is True, and it is set back to
        ' False only after all three are written. Ordem goes to the saved value, Nome to the
        ' displayed text and Codigo to the key.
        Controlador.Detalhe_Cliente.Desabilita_Buscas = True
        Controlador.Detalhe_Cliente.Valor_Salvar = Entidade_Selecionada.Ordem
        Controlador.Detalhe_Cliente.Valor_Detalhe = Entidade_Selecionada.Nome
        Controlador.Detalhe_Cliente.Valor_Chave = Entidade_Selecionada.Codigo
        Controlador.Detalhe_Cliente.Desabilita_Buscas = False

    End Sub

#End Region  'Fim Regiao Clientes

#Region "Buscar Filial"

    Private Sub Text_Filial_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa

        ' The next line looks for the panel among Tela_Raiz's children. It finds the panel only if
        ' Selecionar has already added it by the time this call returns.
        Controlador.Detalhe_Filial.Selecionar(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", Text_Cliente, Nothing, Text_Filial.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing, Nothing, Text_Filial, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, Nothing, 0, False, True, True, "")
        ' Only a child whose type is exactly Tela_Busca_Basicos(Of Filiais, Filiais) matches. If
        ' no child matches, tela is Nothing and no resizing is wired.
        Dim tela As Tela_Busca_Basicos(Of Filiais, Filiais) = Tela_Raiz.Children.Cast(Of Object).Select(Function(telas) CType(telas, UIElement)).Where(Function(telas) telas.GetType = GetType(Tela_Busca_Basicos(Of Filiais, Filiais))).Select(Function(telas) CType(telas, UIElement)).FirstOrDefault()
        If tela IsNot Nothing Then
            Dim JanelaDonaBusca As Window = Janela_Responsavel
            Dim ElementoBusca As FrameworkElement = Me
            ' The fixed panel size is padded on both sides. With 10 on each side the height is 392
            ' + 20 = 412 and the width is 508 + 20 = 528.
            Dim AlturaDestinoBusca As Decimal = CDec(392 + (tela.Padding.Top + tela.Padding.Bottom))
            Dim Tamanho_Largura As Decimal = CDec(508 + (tela.Padding.Right + tela.Padding.Left))
            ' When the panel unloads, the screen animates back to Tela_Raiz's minimum size. The
            ' host window is not resized here.
            AddHandler tela.Unloaded, Sub()
                                          Animar_Altura(ElementoBusca, CInt(ElementoBusca.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                        Sub()
                                                            ElementoBusca.Height = Tela_Raiz.MinHeight
                                                        End Sub, True)
                                          Animar_Largura(ElementoBusca, CInt(ElementoBusca.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                         Sub()
                                                             ElementoBusca.Width = Tela_Raiz.MinWidth
                                                         End Sub, True)
                                      End Sub
            ' When the panel loads, the screen grows to the padded size. As in the client search,
            ' the height callback sets the host window's width and the width callback sets its
            ' height.
            AddHandler tela.Loaded, Sub()
                                        Animar_Altura(ElementoBusca, CInt(ElementoBusca.ActualHeight), CInt(AlturaDestinoBusca), Nothing, 100, 0,
                                                      Sub()
                                                          ElementoBusca.Height = CDbl(AlturaDestinoBusca)
                                                          If TypeOf JanelaDonaBusca Is JaltaRioJanela_Host Then
                                                              JanelaDonaBusca.Width = CDbl(Tamanho_Largura)
                                                          End If
                                                      End Sub, False)
                                        Animar_Largura(ElementoBusca, CInt(ElementoBusca.ActualWidth), CInt(Tamanho_Largura), Nothing, 100, 0,
                                                       Sub()
                                                           ElementoBusca.Width = CDbl(Tamanho_Largura)
                                                           If TypeOf JanelaDonaBusca Is JaltaRioJanela_Host Then
                                                               JanelaDonaBusca.Height = CDbl(AlturaDestinoBusca)
                                                           End If
                                                       End Sub, False)
                                    End Sub
        End If
    End Sub

#End Region

#Region "DataData"
#End Region

#End Region

#End Region

#Region "Teclas de Atalho"
    Private Sub Tela_Rel_Trocas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front, and Handled is reset to False for each key this
        ' screen does not consume, so other handlers still receive it.
        e.Handled = True
        ' This is a mask test, so Ctrl+Shift+P or Ctrl+Alt+P also count as Ctrl+P.
        Dim controle As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control
        Select Case e.Key
            Case Key.P
                If controle Then
                    ' If the button is disabled, Ctrl+P does nothing but the key stays marked
                    ' handled.
                    If btnImprimir.IsEnabled Then btnImprimir_Click()
                Else
                    e.Handled = False
                End If
            Case Key.Escape
                ' Escape is consumed whatever other modifiers are held.
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub
#End Region

    Private Sub Tela_Rel_Trocas_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. Focus therefore moves
        ' to Text_Filial only on the first Loaded event, not when the screen is loaded again.
        Static jaEntrou As Boolean = False
        If jaEntrou Then Exit Sub
        jaEntrou = True
        Me.Text_Filial.Focus()
    End Sub
End Class
