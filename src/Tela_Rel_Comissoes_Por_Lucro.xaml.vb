' Drives a report screen whose data context is a lazily created report controller, which also does
' the printing. The user picks a branch and a salesperson through lookup screens that open over
' this screen, and each one first animates this element, and the host window when it is a
' JaltaRioJanela_Host, to the lookup's size. When a lookup closes, the size goes back to the
' minimum size of Tela_Raiz. Controller events for an error or a finished print hide the wait
' overlay, and Ctrl+P and Escape act as shortcuts for printing and closing.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Ambiente
Imports JaltaRio_Funcoes
Imports JaltaRioControls

#End Region

Public Class Tela_Rel_Comissoes_Por_Lucro
    Inherits JaltaRioTela_Acoplavel

#Region "Atributos"
    ''' <summary>
    ''' Wait overlay that both controller event handlers hide with the same animation call, so the
    ''' screen is not left covered after an error or a print.
    ''' </summary>
    Private Tela_Espera As New Espera_Circular
    ''' <summary>
    ''' Declared WithEvents so the Terminou_Pesquisa handler follows whatever instance is assigned.
    ''' Each lupa click assigns a new search screen, and the Handles binding moves to that new
    ''' instance.
    ''' </summary>
    Private WithEvents _Pesquisa_Funcionarios As Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)
    Private WithEvents _Busca_Basico_Filiais As Tela_Busca_Basicos(Of Filiais, Filiais)
#End Region

#Region "Propriedades"

#Region "Controladores"
    ''' <summary>
    ''' WithEvents so the controller's Ocorreu_Erro_Pesquisa and Executou_Impressao events reach the
    ''' handlers below. Several handlers read this field directly, so they rely on the constructor
    ''' having already created it through the property.
    ''' </summary>
    Private WithEvents _Controlador As Classe_Comissoes_Por_Lucro_Relatorio

    Public ReadOnly Property Controlador As Classe_Comissoes_Por_Lucro_Relatorio
        Get
            ' Lazy creation on first read. The constructor reads the property, so every screen
            ' instance has its controller before any binding or handler uses it.
            If _Controlador Is Nothing Then
                _Controlador = New Classe_Comissoes_Por_Lucro_Relatorio
            End If
            Return _Controlador
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Duration passed through CInt to the animation and fade helpers for the salesperson lookup
    ''' and the branch-close handler. The branch Loaded and Unloaded animations pass a literal 100
    ''' instead.
    ''' </summary>
    Private Tempo As Decimal = 100

#End Region

#Region "Construtores"
    ''' <summary>
    ''' DataContext is set after InitializeComponent so the bindings declared in XAML resolve
    ''' against the controller.
    ''' </summary>
    Public Sub New()
        ' Esta chamada é exigida pelo designer.
        InitializeComponent()
        ' Adicione quaisquer inicializações depois da chamada a InitializeComponent().
        Me.DataContext = Me.Controlador
    End Sub

#End Region

#Region "Teclado"

    ''' <summary>
    ''' Marks every key as handled up front and gives back only the keys it does not use. Ctrl+P
    ''' prints, Escape closes the screen, and everything else keeps normal routing.
    ''' </summary>
    Private Sub Tela_Rel_Comissoes_Resumo_Vendedor_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        e.Handled = True

        'Verifica se o Modificados para Control está ligado!
        Dim ModCtrl As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        ' Verifica qual tecla foi Pressionada!
        Select Case e.Key

            Case Key.P

                ' Analise do Ctrl
                If ModCtrl Then

                    ' Follows the print button's enabled state, so the shortcut cannot print while
                    ' the button itself is disabled.
                    If BtnImprimir.IsEnabled Then
                        BtnImprimir_Click()
                    End If

                Else

                    ' A plain P without Ctrl is released so text boxes still receive the letter.
                    e.Handled = False

                End If

            Case Key.Escape

                Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select
    End Sub

#End Region

#Region "Loaded"

    ''' <summary>
    ''' Loaded can fire again when the element re-enters the visual tree. The Static flag, kept per
    ''' instance, puts focus on the branch field only the first time.
    ''' </summary>
    Private Sub Tela_Rel_Comissoes_Resumo_Vendedor_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Static _initialized As Boolean = False

        If _initialized Then Exit Sub
        _initialized = True

        Text_Filial.Focus()

    End Sub

#End Region

#Region "Impresao"

    ''' <summary>
    ''' Async Sub because it is an event handler. It takes no parameters, so the keyboard handler
    ''' can also call it directly. The print itself runs in the controller, which raises
    ''' Executou_Impressao or Ocorreu_Erro_Pesquisa when done.
    ''' </summary>
    Private Async Sub BtnImprimir_Click() Handles BtnImprimir.Click
        If Await Controlador.Imprimir() Then

        End If
    End Sub

#End Region

#Region "Controlador"

    ''' <summary>
    ''' Shows the exception message in a dialog over Tela_Raiz, then hides the wait overlay so the
    ''' screen stays usable after the failure.
    ''' </summary>
    Private Sub Controlador_Ocorreu_Erro_Pesquisa(ex As Exception) Handles _Controlador.Ocorreu_Erro_Pesquisa
        Dialogo.Exibir(Tela_Raiz, _
                       Tela_Em_Si, _
                       "Atenção", _
                       ex.Message, _
                       Nothing, _
                       Nothing, _
                       False, _
                       "")
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub Controlador_Executou_Impressao() Handles _Controlador.Executou_Impressao
        Modulo_Animacoes.Ocultar_Tela(Tela_Espera, 300, 0, True, Nothing, False, Nothing)
    End Sub

#End Region

#Region "Detalhes Sub Tabela"

#Region "Vendedor"

    ''' <summary>
    ''' Builds a new salesperson search screen on every click, with three templates and a filter.
    ''' This element is then animated to the search's minimum size of 500 by 900, and the search
    ''' opens inside the width animation's completion callback. For example, an element 300 high and
    ''' 600 wide grows to 500 by 900 before the search fades in.
    ''' </summary>
    Private Sub Vendedor_Clicou_Lupa(ByVal sender As Object, ByVal e As Clicou_LupaEventArgs) Handles Text_Vendedor.Clicou_Lupa

        _Pesquisa_Funcionarios = New Tela_Busca_Simples(Of S9DbContext, Funcionarios, Funcionarios, Classe_Funcionarios, Tela_Funcionarios)("Funcionários  - Busca",
                                                                                                              New String() {"Busca_Simples_Funcionarios",
                                                                                                                            "Busca_Media_Funcionarios",
                                                                                                                            "Busca_Completa_Funcionarios"},
                                                                                                              "Estilo_Expander_Busca_Movimento",
                                                                                                              "Estilo_Borda_Externa_Movimento",
                                                                                                              "Nome",
                                                                                                              New Tela_Funcionarios_Busca_Filtro,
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
                                                                                                              Ambiente.Versao_Shop.Todas,
                                                                                                              New Classe_Funcionarios(False, False),
                                                                                                              Nothing,
                                                                                                              Nothing,
                                                                                                              "",
                                                                                                              Nothing)
        ' The handler is attached to the instance just created. It reads the field, so it always
        ' acts on the current search screen.
        AddHandler _Pesquisa_Funcionarios.Alterou_Template,
            Sub(send As Object, Nome_Template As String)
                ' Photo search is turned on only while the complete template is active; switching
                ' to the simple or medium template turns it off again.
                _Pesquisa_Funcionarios.Controlador.Pesquisar_Fotos = Nome_Template = "Busca_Completa_Funcionarios"
            End Sub

        With _Pesquisa_Funcionarios.Controlador.Controlador_Filtro
            ' Of the four role flags, only Vendedor is left True, so the filter starts restricted
            ' to salespeople, showing three records per page.
            .Todos_Vendedor_Tecnico = False
            .Tecnico = False
            .Vendedor_Tecnico = False
            .Vendedor = True
            .Registros_Pagina = 3
        End With

        ' Define tamanhos iniciais da Tela de Busca!
        _Pesquisa_Funcionarios.MinHeight = 500
        _Pesquisa_Funcionarios.MinWidth = 900

        Dim Janela As Window = Janela_Responsavel
        Dim AnimatedElement As FrameworkElement = Me

        ' Height animation. Its callback sets the host window's Width, while the width animation's
        ' callback sets the window's Height, so each callback completes the other dimension on the
        ' window.
        Modulo_Animacoes.Animar_Altura(AnimatedElement, CInt(AnimatedElement.ActualHeight), CInt(_Pesquisa_Funcionarios.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           AnimatedElement.Height = _Pesquisa_Funcionarios.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Pesquisa_Funcionarios.MinWidth
                                           End If
                                       End Sub, False)

        Modulo_Animacoes.Animar_Largura(AnimatedElement, CInt(AnimatedElement.ActualWidth), CInt(_Pesquisa_Funcionarios.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            ' Opacity is set to zero before opening so that
                                            ' Extensoes_Opacidade.Exibir can fade the search in
                                            ' rather than have it appear at once.
                                            _Pesquisa_Funcionarios.Opacity = 0

                                            ' Exibe a tela de pesquisa!
                                            _Pesquisa_Funcionarios.Abrir_Selecao(Tela_Raiz, Tela_Em_Si, Data_Inicio, Text_Vendedor.Text, New Thickness(10, 50, 10, 50), Text_Vendedor, False, True, True, True, True)

                                            Extensoes_Opacidade.Exibir(_Pesquisa_Funcionarios, CInt(Tempo), 0, Nothing, True)

                                            AnimatedElement.Width = _Pesquisa_Funcionarios.MinWidth
                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Pesquisa_Funcionarios.MinHeight
                                            End If
                                        End Sub, False)

    End Sub

    ''' <summary>
    ''' Runs when the salesperson search ends, whether or not it was cancelled, and first shrinks
    ''' this element back to the minimum size of Tela_Raiz. Only a completed search that returns an
    ''' entity changes the controller's salesperson detail.
    ''' </summary>
    Private Sub _Pesquisa_Funcionarios_Terminou_Pesquisa(ByVal Cancelado As Boolean, ByVal Entidade_Selecionada As Funcionarios) Handles _Pesquisa_Funcionarios.Terminou_Pesquisa

        Dim Elemento As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(Me.Tela_Raiz.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           Elemento.Height = Tela_Raiz.MinHeight
                                       End Sub, True)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(Me.Tela_Raiz.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            Elemento.Width = Tela_Raiz.MinWidth
                                        End Sub, True)

        If Cancelado = True Then

        Else
            ' A completed search with no selected entity leaves the current salesperson unchanged.
            If Entidade_Selecionada Is Nothing Then
                Exit Sub
            End If

            ' The three values (Ordem, Codigo and Apelido) are written while Desabilita_Buscas is
            ' True, and the flag is reset to False right after. Whatever the flag governs is off
            ' only during these assignments.
            _Controlador.Detalhe_Vendedor.Desabilita_Buscas = True
            _Controlador.Detalhe_Vendedor.Valor_Salvar = Entidade_Selecionada.Ordem
            _Controlador.Detalhe_Vendedor.Valor_Chave = Entidade_Selecionada.Codigo
            _Controlador.Detalhe_Vendedor.Valor_Detalhe = Entidade_Selecionada.Apelido
            _Controlador.Detalhe_Vendedor.Desabilita_Buscas = False

        End If

    End Sub

#End Region

#Region "Filiais"

    ''' <summary>
    ''' Delegates the branch lookup to the controller's Detalhe_Filial.Selecionar. It then finds the
    ''' lookup screen among the children of Tela_Raiz and hooks resize animations to that screen's
    ''' Loaded and Unloaded events. If no such screen is found, no resizing happens.
    ''' </summary>
    Private Sub Filial_Codigo_Clicou_Lupa(ByVal sender As Object, ByVal e As RoutedEventArgs) Handles Text_Filial.Clicou_Lupa
        _Controlador.Detalhe_Filial.Selecionar(Tela_Raiz,
                                               Tela_Em_Si,
                                               "Filiais - Busca",
                                               Text_Vendedor,
                                               Nothing,
                                               Text_Filial.Text,
                                               Nothing,
                                               Nothing,
                                               Nothing,
                                               "",
                                               Nothing,
                                               Nothing,
                                               New Thickness(10, 50, 10, 50),
                                               Text_Filial,
                                               False,
                                               False,
                                               Ambiente.Estilo_Borda_Fundo_Modulos.Movimento,
                                               Nothing,
                                               0,
                                               False,
                                               True,
                                               True,
                                               "")

        ' Matches the exact generic type with Is, so a subclass would not match. FirstOrDefault
        ' takes the first match, or Nothing when there is none.
        Dim Tela As Tela_Busca_Basicos(Of Filiais, Filiais) = (From telas As UIElement In Tela_Raiz.Children
                                                              Where telas.GetType Is GetType(Tela_Busca_Basicos(Of Filiais, Filiais))
                                                              Select telas).FirstOrDefault
        If Tela IsNot Nothing Then

            Dim JanelaFiliais As Window = Janela_Responsavel
            Dim ElementoFiliais As FrameworkElement = Me

            ' Despite its name, PosicaoEsquerda is used as the height target: 392 plus the top and
            ' bottom padding. The width target is 508 plus the side padding. For example, padding
            ' of 50 top and bottom and 10 each side gives 492 high by 528 wide.
            Dim PosicaoEsquerda As Decimal = 392 + (Tela.Padding.Top + Tela.Padding.Bottom)
            Dim LarguraDestino As Decimal = 508 + (Tela.Padding.Right + Tela.Padding.Left)

            ' When the branch lookup leaves the tree, this element animates back to the minimum
            ' size of Tela_Raiz, the same restore used after the salesperson search.
            AddHandler Tela.Unloaded, Sub()
                                          Modulo_Animacoes.Animar_Altura(ElementoFiliais, CInt(ElementoFiliais.ActualHeight), CInt(Tela_Raiz.MinHeight), Nothing, 100, 0,
                                                                         Sub()
                                                                             ElementoFiliais.Height = Tela_Raiz.MinHeight
                                                                         End Sub, True)
                                          Modulo_Animacoes.Animar_Largura(ElementoFiliais, CInt(ElementoFiliais.ActualWidth), CInt(Tela_Raiz.MinWidth), Nothing, 100, 0,
                                                                          Sub()
                                                                              ElementoFiliais.Width = Tela_Raiz.MinWidth
                                                                          End Sub, True)
                                      End Sub

            ' When the branch lookup is loaded, this element grows to the padded target size. The
            ' host window gets crossed dimensions from the two callbacks, as in the salesperson
            ' lookup.
            AddHandler Tela.Loaded, Sub()
                                        Modulo_Animacoes.Animar_Altura(ElementoFiliais, CInt(ElementoFiliais.ActualHeight), CInt(PosicaoEsquerda), Nothing, 100, 0,
                                                                       Sub()
                                                                           ElementoFiliais.Height = CDbl(PosicaoEsquerda)
                                                                           If TypeOf JanelaFiliais Is JaltaRioJanela_Host Then
                                                                               JanelaFiliais.Width = CDbl(LarguraDestino)
                                                                           End If
                                                                       End Sub, False)
                                        Modulo_Animacoes.Animar_Largura(ElementoFiliais, CInt(ElementoFiliais.ActualWidth), CInt(LarguraDestino), Nothing, 100, 0,
                                                                        Sub()
                                                                            ElementoFiliais.Width = CDbl(LarguraDestino)
                                                                            If TypeOf JanelaFiliais Is JaltaRioJanela_Host Then
                                                                                JanelaFiliais.Height = CDbl(PosicaoEsquerda)
                                                                            End If
                                                                        End Sub, False)
                                    End Sub

        End If
    End Sub

    ''' <summary>
    ''' On Fechou_Janela, sets the branch search's minimum size to 310 by 480 and animates this
    ''' element and the host window to it. The search is then faded in from zero opacity, in the
    ''' same way as the salesperson search.
    ''' </summary>
    Private Sub _Busca_Basico_Filiais_Fechou_Janela() Handles _Busca_Basico_Filiais.Fechou_Janela
        ' Define tamanhos iniciais da Tela de Busca!
        _Busca_Basico_Filiais.MinHeight = 310
        _Busca_Basico_Filiais.MinWidth = 480

        Dim Janela As Window = Janela_Responsavel
        Dim Elemento As FrameworkElement = Me

        Modulo_Animacoes.Animar_Altura(Elemento, CInt(Elemento.ActualHeight), CInt(_Busca_Basico_Filiais.MinHeight), Nothing, CInt(Tempo), 0,
                                       Sub()
                                           Elemento.Height = _Busca_Basico_Filiais.MinHeight
                                           If TypeOf Janela Is JaltaRioJanela_Host Then
                                               Janela.Width = _Busca_Basico_Filiais.MinWidth
                                           End If
                                       End Sub, False)
        Modulo_Animacoes.Animar_Largura(Elemento, CInt(Elemento.ActualWidth), CInt(_Busca_Basico_Filiais.MinWidth), Nothing, CInt(Tempo), 0,
                                        Sub()
                                            _Busca_Basico_Filiais.Opacity = 0
                                            Extensoes_Opacidade.Exibir(_Busca_Basico_Filiais, CInt(Tempo), 0, Nothing, True)
                                            Elemento.Width = _Busca_Basico_Filiais.MinWidth
                                            If TypeOf Janela Is JaltaRioJanela_Host Then
                                                Janela.Height = _Busca_Basico_Filiais.MinHeight
                                            End If
                                        End Sub, False)
    End Sub

#End Region
#End Region

#Region "Ajuda"

    ''' <summary>
    ''' The popup is kept in a Static local per instance. A new one is created and shown only when
    ''' none exists yet or the previous one reports Fechado, so repeated clicks do not stack help
    ''' popups.
    ''' </summary>
    Private Sub B_Ajuda_Comissoes_Lucro_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Comissoes_Lucro.MouseUp
        Static _ajudaComissoes As Ajuda_Comissoes_Lucro

        If _ajudaComissoes Is Nothing OrElse _ajudaComissoes.Situacao = JaltaRioPopup_Situacao.Fechado Then
            _ajudaComissoes = New Ajuda_Comissoes_Lucro
            _ajudaComissoes.Mostrar(Me, B_Ajuda_Comissoes_Lucro, Nothing)
        End If
    End Sub

#End Region

End Class
