' A popup control that lists FCI records for a sale movement item and lets the user pick one. The
' constructor binds the control to the item and starts an asynchronous search through the item's
' FCI controller. The cursor shows busy until that search completes. The F2 key, the select button
' or a double-click on a cell hides the control with an animation, then raises Selecionou with the
' chosen grid row and returns focus to the control given at construction. Escape or the back
' button hides the control the same way but raises no event.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Ambiente

Public Class UC_Movimento_Saida_Buscar_FCI : Implements INotifyPropertyChanged

#Region "Eventos"
    ''' <summary>
    ''' Raised only from the hide animation's callback, so listeners receive the chosen record after
    ''' the control has been hidden.
    ''' </summary>
    Public Event Selecionou(ByVal Item As Prod_Serv_FCIBase)
#End Region

#Region "Propriedades"

    ''' <summary>
    ''' Receives focus once the control is hidden, whether the user went back or made a selection.
    ''' </summary>
    Private _Retorno_Foco As Control
    Private _Item As Movimento_Item
    Public Property Item As Movimento_Item
        Get
            Return _Item
        End Get
        Set(ByVal Valor As Movimento_Item)
            _Item = Valor
        End Set
    End Property

#End Region

#Region "Construtor"

    Public Sub New(ByVal Item As Movimento_Item, ByVal Retorno_Foco As Control)

        ' Esta chamada é necessária pelo designer.
        Me.InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _Item = Item
        _Retorno_Foco = Retorno_Foco
        ' XAML bindings resolve against the Movimento_Item, not this control. The Item setter
        ' raises no change notification, so bindings only see a new item through the "Item"
        ' notification sent elsewhere.
        Me.DataContext = Me.Item

        ' Pesquisar is an Async Sub, so the constructor returns before the search has finished.
        Pesquisar()

    End Sub

#End Region

#Region "INotifyPropertyChanged"
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Sub Envia_Propriedade_Alterada(ByVal Nome_Propriedade As String)

        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome_Propriedade))

    End Sub

#End Region

#Region "Chave Pressionada"
    Private Sub UC_Movimento_Contas_Atrasadas_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        Select Case e.Key
            Case Key.Escape
                ' Marked handled even when the button is disabled, so Escape never reaches parent
                ' screens.
                e.Handled = True
                If B_Voltar.IsEnabled Then

                    B_Voltar_Click()

                End If

            Case Key.F2
                ' Like Escape, F2 is consumed here whether or not selection is possible.
                e.Handled = True
                If B_Selecionar.IsEnabled Then
                    B_Selecionar_Click()

                End If

        End Select

    End Sub

#End Region

#Region "Voltar"
    Private Sub B_Voltar_Click() Handles B_Voltar.Click

        ' The callback runs after the hide and returns focus to the control that opened this
        ' screen.
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub() _Retorno_Foco.Focus(), False, Nothing)

    End Sub

#End Region

#Region "Loaded"

    Private Sub UC_Movimento_Saida_Buscar_FCI_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Gives the grid keyboard focus so Escape, F2 and arrow keys work at once.
        DataGrid_Contas.Focus()
    End Sub

#End Region

#Region "Botões Menu"

#Region "Exportar"
    Private Sub B_Exportar_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Exportar.Click

        Dim Caminho As String = ""

        Dim Exportar_Arquivo As New Microsoft.Win32.SaveFileDialog
        Exportar_Arquivo.InitialDirectory = Ambiente.Sistema.StartUpPath
        ' Suggests FCI.xls in the startup folder; the user may choose another path.
        Exportar_Arquivo.FileName = Ambiente.Sistema.StartUpPath & "\FCI.xls"
        Exportar_Arquivo.Filter = "XLS (*.xls) | *.xls"
        If Exportar_Arquivo.ShowDialog = True AndAlso Not String.IsNullOrEmpty(Exportar_Arquivo.FileName) Then

            Caminho = Exportar_Arquivo.FileName

            Try
                ' Export failures are caught and shown as an alert with the exception message
                ' instead of propagating.
                Me.DataGrid_Contas.Exportar(JaltaRioControls.JaltaRioDataGrid.Formato_Exportacao.Excel, Caminho)
            Catch ex As Exception
                Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                                  ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alerta, Nothing, Me.B_Exportar, Nothing, "", TextAlignment.Center, False, True, False)
            End Try

        End If

    End Sub

#End Region

#Region "Imprimir"
    Private Sub B_Imprimir_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Imprimir.Click
        Try
            Me.DataGrid_Contas.Imprimir("FCI", "", GrapeCity.ActiveReports.Document.Section.PageOrientation.Portrait, "", Nothing, Nothing)
        Catch ex As Exception
            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                              ex.Message, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alerta, Nothing, Me.B_Imprimir, Nothing, "", TextAlignment.Center, False, True, False)
        End Try

    End Sub
#End Region

#End Region

#Region "Pesquisar"

    Private Async Sub Pesquisar()

        Dim Tarefa_Thread As System.Threading.Tasks.Task(Of List(Of Prod_Serv_FCIBase))

        ' The task is started before the busy cursor is set; the cursor is restored only after
        ' Await_Util returns.
        Tarefa_Thread = Item.Controlador_Prod_Serv_FCI.Pesquisar(True, False, True)

        Modulo_Cursor.Cursor_Ocupado()

        Await Tarefas.Await_Util(Tarefa_Thread)

        Modulo_Cursor.Cursor_Normal()

    End Sub

    Private Sub RefreshItemDetail()

        ' Reloads the detail for the item's product order, then raises a change for "Item" so the
        ' bindings re-read the updated data.
        _Item.Controlador_Prod_Serv_FCI.Pesquisar_Detalhe(_Item.Linha_Banco_Dados.Ordem_Prod_Serv, True)
        Envia_Propriedade_Alterada("Item")

    End Sub

    Private Sub MoveFocusNext()

        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

    End Sub

#End Region

#Region "Selecionar"

    Private Sub B_Selecionar_Click() Handles B_Selecionar.Click

        ' Without a selected row there is nothing to send, so the user is warned and the control
        ' stays open.
        If Me.DataGrid_Contas.SelectedItem Is Nothing Then

            Dialogo.Exibir(Me.Tela_Raiz, Me.Tela_Em_Si, "Atenção",
                                "Selecione ao menos um FCI.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Alerta, Nothing, Me.B_Selecionar, Nothing, "", TextAlignment.Center, False, True, False)
            Exit Sub

        End If

        ' Captured before the animation so the callback sends this row even if the selection
        ' changes during the hide.
        Dim Item_FCI As Prod_Serv_FCIBase = Me.DataGrid_Contas.SelectedItem

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()

                                                            RaiseEvent Selecionou(Item_FCI)

                                                            Me._Retorno_Foco.Focus()

                                                        End Sub, False, Nothing)


    End Sub

    Private Sub DataGrid_Contas_MouseDoubleClick(sender As System.Object, e As System.Windows.Input.MouseButtonEventArgs) Handles DataGrid_Contas.MouseDoubleClick

        ' Proceeds only when the helper reports that the double-click hit a grid cell.
        If Not S9_Funcoes.Funcoes.Verifica_Se_Clicou_Celula_Grid(e) Then

            Exit Sub

        End If

        ' From here on this follows the same path as B_Selecionar_Click: hide, raise Selecionou,
        ' then restore focus.
        Dim Item_FCI As Prod_Serv_FCIBase = Me.DataGrid_Contas.SelectedItem

        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Sub()

                                                            RaiseEvent Selecionou(Item_FCI)

                                                            Me._Retorno_Foco.Focus()

                                                        End Sub, False, Nothing)

    End Sub


#End Region

End Class
