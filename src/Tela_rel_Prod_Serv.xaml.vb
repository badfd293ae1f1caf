' Code-behind for a WPF report screen for products and services. The constructor takes four user
' controls out of Slider_Menu, binds the screen to a Classe_Prod_Serv_Relatorio controller and
' focuses the first field of the current tab. The print button or Ctrl+P calls Imprimir, which
' chooses a print routine from the fiscal mode and the product configuration and shows validation
' failures in a dialog. The one-time Loaded handler hides the search fields that the configuration
' turns off.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes


Public Class Tela_Rel_Prod_Serv
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements ComponentModel.INotifyPropertyChanged


#Region "Variáveis"

    ''' <summary>
    ''' Created by the field initializer, so the instance already exists when the constructor
    ''' assigns DataContext from Controlador.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Prod_Serv_Relatorio
    Private _UC_Rel_Prod_Serv_Avancado As UC_Rel_Prod_Serv_Avancado
    Private _UC_Rel_Prod_Serv_Geral As UC_Rel_Prod_Serv_Geral
    Private _UC_Rel_Prod_Serv_Selecoes As UC_Rel_Prod_Serv_Selecoes
    Private _UC_Rel_Prod_Serv_Impostos As UC_Rel_Prod_Serv_Impostos

    Public ReadOnly Property UC_Rel_Prod_Serv_Geral As UC_Rel_Prod_Serv_Geral
        Get
            Return _UC_Rel_Prod_Serv_Geral
        End Get
    End Property

    Public ReadOnly Property UC_Rel_Prod_Serv_Selecoes As UC_Rel_Prod_Serv_Selecoes
        Get
            Return _UC_Rel_Prod_Serv_Selecoes
        End Get
    End Property

#End Region

#Region "Propriedades"

    Public Event PropertyChanged As ComponentModel.PropertyChangedEventHandler Implements ComponentModel.INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' The setter only replaces the field. DataContext keeps the instance it got in the
    ''' constructor, and no PropertyChanged is raised.
    ''' </summary>
    Public Property Controlador As Classe_Prod_Serv_Relatorio
        Get
            Return _Controlador
        End Get
        Set(value As Classe_Prod_Serv_Relatorio)
            _Controlador = value
        End Set
    End Property


    Public Sub New()
        Me.InitializeComponent()
        ' All four fields must be filled before Setar_Foco runs, because it calls members on them
        ' without checking for Nothing.
        _UC_Rel_Prod_Serv_Avancado = Me.Slider_Menu.Retorna_UserControl(Of UC_Rel_Prod_Serv_Avancado)()
        _UC_Rel_Prod_Serv_Geral = Me.Slider_Menu.Retorna_UserControl(Of UC_Rel_Prod_Serv_Geral)()
        _UC_Rel_Prod_Serv_Impostos = Me.Slider_Menu.Retorna_UserControl(Of UC_Rel_Prod_Serv_Impostos)()
        _UC_Rel_Prod_Serv_Selecoes = Me.Slider_Menu.Retorna_UserControl(Of UC_Rel_Prod_Serv_Selecoes)()

        ' Bindings in the XAML resolve against the controller, not against the screen itself.
        Me.DataContext = Me.Controlador

        Setar_Foco()
    End Sub

#End Region

#Region "Comandos"


    Private Sub btnImprimir_Click() Handles btnImprimir.Click
        Imprimir()
    End Sub

    ''' <summary>
    ''' The advanced routine runs only outside fiscal mode with USAR_RELATORIO_AVANCADO on. Example:
    ''' Executando_Fiscal = False and the flag True calls After_Imprimir_Produto. Fiscal mode, or
    ''' the flag off, calls Imprimir_Produto.
    ''' </summary>
    Private Async Sub Imprimir()
        Dim Controle_Ativo As Object = Nothing
        Dim UC_Ativo As UserControl = Nothing

        Try
            If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal = False Then
                If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_RELATORIO_AVANCADO Then
                    After_Imprimir_Produto()
                Else
                    Imprimir_Produto()
                End If

            Else

                Imprimir_Produto()

            End If

        Catch ex As Validacao.Campo_Obrigatorio_Branco
            ' Dispatcher.Invoke runs the dialog on the UI thread. The lambda passed to it asks
            ' Slider_Menu to select UC_Ativo and Controle_Ativo.
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                                                    Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Ativo, CType(Controle_Ativo, Control)),
                                                    "", TextAlignment.Left, False, True, False)
                                 End Sub)

        Catch ex As Validacao.Campo_Incorreto
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                                                    Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Ativo, CType(Controle_Ativo, Control)),
                                                    "", TextAlignment.Left, False, True, False)
                                 End Sub)

        Catch ex As Validacao.Campo_Corporate
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                                                    Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Ativo, CType(Controle_Ativo, Control)),
                                                    "", TextAlignment.Left, False, True, False)
                                 End Sub)

        Catch ex As Exception
            Me.Dispatcher.Invoke(Sub()
                                     Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Erro", ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Nothing,
                                                    Sub() Me.Slider_Menu.Seleciona_UserControl(Of UserControl)(UC_Ativo, CType(Controle_Ativo, Control)),
                                                    "", TextAlignment.Left, False, True, False)
                                 End Sub)
        End Try
    End Sub

    Private Sub Tela_Rel_Prod_Serv_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' The key is marked handled up front and released only for keys this handler does not
        ' consume. Ctrl+P and Escape are consumed, and a plain P goes on to other handlers.
        e.Handled = True
        ' Bitwise test, so Ctrl+P still counts when Shift or Alt is also held.
        Dim Ctrl_Pressed = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key
            Case Key.P
                If Ctrl_Pressed = True Then
                    ' A disabled print button also blocks the shortcut, and the key is still
                    ' swallowed.
                    If Me.btnImprimir.IsEnabled Then Me.btnImprimir_Click()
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
    ''' Maps tab indexes 0 to 3 to the first field of each tab. Any other index leaves focus
    ''' unchanged.
    ''' </summary>
    Private Sub Setar_Foco()
        Select Case Me.Slider_Menu.SelectedIndex
            Case 0
                _UC_Rel_Prod_Serv_Geral.Text_Prod_Serv.Focus()
            Case 1
                _UC_Rel_Prod_Serv_Selecoes.Text_Classe.Focus()
            Case 2
                _UC_Rel_Prod_Serv_Impostos.Text_Classe_Imposto_Saida.Focus()
            Case 3
                _UC_Rel_Prod_Serv_Avancado.chk_Imprimir.Focus()

        End Select
    End Sub


    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick
        ' Marking the tunneling preview event handled keeps the double-click from reaching the
        ' elements inside the control bar, including the bubbling MouseDoubleClick.
        e.Handled = True
    End Sub

#End Region

#Region "Carregamento"


    Private Sub Tela_Rel_Prod_Serv_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method keeps its value per instance. Loaded can fire again
        ' when the element re-enters the visual tree, and this guard runs the setup only the first
        ' time.
        Static _hasLoaded As Boolean = False
        If _hasLoaded Then Return
        _hasLoaded = True

        ' In fiscal mode the control bar hides its dock/undock option.
        If S9_Ambiente.Ambiente.Fiscal.Geral.Executando_Fiscal Then
            Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        End If

        ' Repeats the focus step now that the screen has loaded.
        Setar_Foco()

        ' Each search slot from 1 to 3 has a text box, a description and a detail element, and all
        ' three are collapsed together when that slot's flag is off. Collapsed also removes their
        ' layout space.
        If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False Then
            _UC_Rel_Prod_Serv_Selecoes.Text_Pesquisa1.Visibility = Visibility.Collapsed
            _UC_Rel_Prod_Serv_Selecoes.Descricao_Pesquisa1.Visibility = Visibility.Collapsed
            _UC_Rel_Prod_Serv_Selecoes.Detalhe_Pesquisa1.Visibility = Visibility.Collapsed
        End If

        If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False Then
            _UC_Rel_Prod_Serv_Selecoes.Text_Pesquisa2.Visibility = Visibility.Collapsed
            _UC_Rel_Prod_Serv_Selecoes.Descricao_Pesquisa2.Visibility = Visibility.Collapsed
            _UC_Rel_Prod_Serv_Selecoes.Detalhe_Pesquisa2.Visibility = Visibility.Collapsed
        End If

        If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            _UC_Rel_Prod_Serv_Selecoes.Text_Pesquisa3.Visibility = Visibility.Collapsed
            _UC_Rel_Prod_Serv_Selecoes.Descricao_Pesquisa3.Visibility = Visibility.Collapsed
            _UC_Rel_Prod_Serv_Selecoes.Detalhe_Pesquisa3.Visibility = Visibility.Collapsed
        End If

        ' The group container is hidden only when all three flags are off. Example: with only
        ' USAR_PESQUISA2 off, slot 2 is collapsed above while the group and slots 1 and 3 stay
        ' visible.
        If S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA1 = False And S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA2 = False And S9_Ambiente.Ambiente.Configuracao_Produto.USAR_PESQUISA3 = False Then
            _UC_Rel_Prod_Serv_Selecoes.Grupo_Pesquisas.Visibility = Visibility.Collapsed
        End If

    End Sub


#End Region

End Class
