' Dockable report screen that owns its report controller and makes it the DataContext, so the XAML
' reads from it. At construction it loads the available sizes and colors and fetches two user
' controls from the slider menu. Escape closes the screen, and the first Loaded event moves focus
' to the first focusable element.
Imports S9_Classes
Imports System.Windows.Input

Public Class Tela_Rel_Estoque_Vendas_Grade
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

#Region " Atributos "

#End Region

#Region " Get/Set "

    ''' <summary>
    ''' WithEvents lets Handles clauses on this class subscribe to the controller's events.
    ''' </summary>
    Private WithEvents _Controlador As New Classe_Estoque_Vendas_Relatorio

    Public ReadOnly Property Controlador() As Classe_Estoque_Vendas_Relatorio
        Get
            Return _Controlador
        End Get
    End Property

#End Region

#Region " UserControls "

    Private _UC_Rel_Estoque_Venda_Grade As UC_Rel_Estoque_Vendas_Grade_Geral
    Private _UC_Rel_Estoque_Venda_Grade_Opcoes As UC_Rel_Estoque_Vendas_Grade_Opcoes

#End Region

#Region " Construtores "

    Sub New()
        InitializeComponent()
        ' Esta chamada é requerida pelo designer.


        'Add any initialization after the InitializeComponent() call.
        _UC_Rel_Estoque_Venda_Grade = Slider_Menu.Retorna_UserControl(Of UC_Rel_Estoque_Vendas_Grade_Geral)()
        _UC_Rel_Estoque_Venda_Grade_Opcoes = Slider_Menu.Retorna_UserControl(Of UC_Rel_Estoque_Vendas_Grade_Opcoes)()

        ' DataContext
        DataContext = Controlador

        ' Runs after the DataContext is set, so the controller is already the binding source when
        ' these lists load.
        Controlador.Busca_Tamanhos_Disponiveis()
        Controlador.Busca_Cores_Disponiveis()

    End Sub

#End Region

#Region " Impressão "

    Private Sub btnImprimir_Click(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles btnImprimir.Click
        Imprimir(sender, e)
    End Sub

    Private Async Sub Imprimir()
        Dim dt As System.Data.DataTable = Await Controlador.Busca_Dados_Impressao()
    End Sub

#End Region

#Region " Teclado "

    Private Sub Tela_Rel_Estoque_Vendas_Grade_KeyDown(sender As System.Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marks the key handled first; only Escape keeps it so, and any other key is released for
        ' other handlers.
        e.Handled = True

        Select Case e.Key
            Case Key.Escape
                Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select

    End Sub

#End Region

#Region " Inicialização "

    Private Sub Tela_Rel_Estoque_Vendas_Grade_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        ' A Static local keeps its value between calls, so focus moves only on the first Loaded
        ' event, not on later ones.
        Static _focusMoved As Boolean = False
        If _focusMoved Then Exit Sub
        _focusMoved = True
        ' Next, requested from the screen itself, moves focus into its first focusable child.
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

#End Region

End Class
