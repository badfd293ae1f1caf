' Exit panel that lists the current branch's open outgoing entries, each with its sequence number
' and summed final price. On load it fills Lista from Verificador_Saidas_Em_Aberto and closes
' itself at once when nothing is open. Load errors are logged and shown in a dialog. The control
' is its own DataContext and raises PropertyChanged when Lista is replaced, so bindings follow the
' new collection. Cancel raises Cancelou_Sair before closing, while the exit button and Escape
' only close, so listeners can tell the two outcomes apart.
Imports System.Collections.ObjectModel
Imports System.Windows
Partial Public Class UC_Movimentos_Pendentes_Sair
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements System.ComponentModel.INotifyPropertyChanged

    'Propriedaders e variáveis
    Public Class Movimentos_Pendentes_Grid
        Public Property Sequencia As Integer
        Public Property Total As Decimal
    End Class

    Public Event Cancelou_Sair()

    Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged

    Private _Lista As New ObservableCollection(Of Movimentos_Pendentes_Grid)
    Public Property Lista() As ObservableCollection(Of Movimentos_Pendentes_Grid)
        Get
            Return _Lista
        End Get
        Set(ByVal value As ObservableCollection(Of Movimentos_Pendentes_Grid))
            _Lista = value
            ' Carregar_Lista replaces the whole collection, so bindings need this notification to
            ' pick up the new instance.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Lista"))
        End Set
    End Property

    Public Sub New()

        InitializeComponent()
        ' Binding to itself lets the markup reach Lista directly.
        Me.DataContext = Me

    End Sub
    Private Sub UC_Movimentos_Pendentes_Sair_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Input.Key.Escape
                Fechar()
        End Select
    End Sub
    Private Sub UC_Movimentos_Pendentes_Sair_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        'PERMITE QUE A TELA CARREGUE COM FOCO VAZIO, FAZENDO COM QUE O SISTEMA RECONHEÇA AS TECLAS DE ATALHO
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(Windows.Input.FocusNavigationDirection.Next))
        Try

            Carregar_Lista()
            ' An empty result, such as zero open entries, gives Count 0 and closes the panel
            ' without any choice being offered.
            If Lista.Count = 0 Then
                Fechar()
            End If

        Catch ex As Exception
            S9_Classe_Dados.Util.Log.Log.Escrever(ex)
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, vbCritical, ex.Message)
        End Try


    End Sub
    Private Sub Carregar_Lista()
        ' Each open entry becomes one row, with Sequencia copied and Total taken from
        ' Preco_Final_Somado. Assigning through the property fires PropertyChanged.
        Lista = New ObservableCollection(Of Movimentos_Pendentes_Grid)(
            From M In S9_Classes.Verificador_Saidas_Em_Aberto.Saidas_Em_Aberto(S9_Ambiente.Ambiente.Filial_Atual.Instancia.Ordem)
            Select New Movimentos_Pendentes_Grid With {.Sequencia = M.Sequencia, .Total = M.Preco_Final_Somado})
    End Sub
    Private Sub B_Cancelar_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Cancelar.Click
        ' Raised before Fechar so that listeners learn of the cancel before the panel closes.
        RaiseEvent Cancelou_Sair()
        Fechar()
    End Sub
    Private Sub B_Sair_Sistema_Click(sender As Object, e As System.Windows.RoutedEventArgs) Handles B_Sair_Sistema.Click
        'FECHA O SISTEMA
        Fechar()
    End Sub

End Class
