' A dockable WPF screen for reprinting receipts. One receipts controller is shared as this
' screen's DataContext and by the receipt screen it builds. On its first load the screen opens the
' search panel. F11 reopens that panel, F1 opens help and Escape closes the screen. Printing sends
' the receipt selected in the grid to the receipt screen and then shows that screen. When the
' receipt screen closes, focus returns to the print button.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Utilitarios_Dados
Imports S9_Funcoes
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classes
Imports S9_Classe_Dados

Public Class Tela_Financeiro_Recibo_Reimpressao
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    Private _Tela_Enum As Tela_Origem_Logs = Tela_Origem_Logs.Recibo_Loja_Reimpressao
    Public ReadOnly Property Tela_Enum As Tela_Origem_Logs
        Get
            Return _Tela_Enum
        End Get
    End Property

    Public Controlador As Classe_Financeiro_Recibos
    Dim Busca As New Tela_Financeiro_Recibo_Busca

    Private WithEvents Tela_Recibo As Tela_Financeiro_Recibo

    Public Sub New()


        ' Esta chamada é exigida pelo designer.
        InitializeComponent()


        ' The controller is created for reprint mode before the receipt screen, so the screen and
        ' the bindings share the same instance.
        Controlador = New Classe_Financeiro_Recibos(Tela_De_Origem.Recibo_Loja_Reimpressao, False, False, False, True, False, False)
        DataContext = Controlador
        Tela_Recibo = New Tela_Financeiro_Recibo(Controlador, Nothing)

        ' Adicione qualquer inicialização após a chamada a InitializeComponent().


    End Sub

    Private Sub Tela_Recibo_Reimpressao_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles MyBase.Loaded
        ' Loaded can fire again when the element is re-added to the visual tree, and the static
        ' flag keeps the search panel from reopening each time.
        Static Carregou As Boolean = False
        If Carregou Then
            Exit Sub
        Else
            Carregou = True
        End If
        B_Buscar_Click()
    End Sub
    Private Sub Tela_Recibo_Reimpressao_KeyDown(sender As Object, e As Input.KeyEventArgs) Handles MyBase.KeyDown
        ' The key is marked handled up front, and Case Else clears it so unlisted keys keep
        ' routing.
        e.Handled = True
        Select Case e.Key
            Case Key.F1
                Arquivos_Ajuda.Abrir_Ajuda(Me.Tela_Enum)
            Case Key.F11
                ' These checks mirror the button's state, so the shortcut cannot bypass a disabled
                ' or hidden button.
                If B_Buscar.IsEnabled AndAlso B_Buscar.IsVisible Then B_Buscar_Click()
            Case Key.Escape
                If Botoes_Controle_Tela.IsEnabled AndAlso Botoes_Controle_Tela.IsVisible Then Botoes_Controle_Tela.Fechar()
            Case Else
                e.Handled = False
        End Select
    End Sub

    Private Sub B_Buscar_Click() Handles B_Buscar.Click
        Modulo_Animacoes.Exibir_Tela(Busca,
                                     Tela_Raiz, Tela_Em_Si, True, 300, 0, True, Sub() Busca.Filial_Busca.Focus(), Nothing, True, Nothing)
    End Sub

    Private Sub B_Imprimir_Click(sender As Object, e As RoutedEventArgs) Handles B_Imprimir.Click

        Dim Grid = DataGrid_Recibos
        Dim Item = CType(Grid.SelectedItem, Recibos)
        ' Without a selection the click does nothing.
        If Item Is Nothing Then Exit Sub

        Tela_Recibo.Abrir_Recibo(Item.Ordem, True)

        Modulo_Animacoes.Exibir_Tela(Tela_Recibo,
                                     Tela_Raiz, Tela_Em_Si, True, 300, 0,
                                     True, Nothing, Nothing, True, Tela_Recibo.B_Imprimir_Padrao)

    End Sub

    Private Sub Tela_Recibo_Fechou_Tela() Handles Tela_Recibo.Fechou_Tela
        ' Focus returns to the print button, so another receipt can be reprinted right away.
        B_Imprimir.Focus()
    End Sub

End Class
