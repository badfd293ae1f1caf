' Provides the price-editing panel of the product/service screen in WPF. The refresh button runs
' the parent's price controller search on a background thread. The grid's "Novo Preço" column
' edits can flag a row's entity as Modified. The save button checks the user's Alterar permission
' on "Prod_Serv", saves through the same controller off the UI thread and then shows the record
' count or the error in a dialog. All work goes through Tela_Pai, so it must be assigned before
' any button is used. Failures are turned into message strings that are shown on the dispatcher
' thread.
#Region "Imports"

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Media.Animation
Imports System.Data.Entity
Imports S9_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes

#End Region ' Imports

#Region "Partial Public Class UC_ProdServ_Precos_"

Public Class ProdServEditScreen

#Region "Propriedades"

    ''' <summary>
    ''' Supplies the controller used for searching and saving, and the Tela_Raiz and Tela_Em_Si pair
    ''' that every dialog here is opened with.
    ''' </summary>
    Public WithEvents Tela_Pai As Tela_ProdServ
    ''' <summary>
    ''' Set back to Nothing on the UI thread once a save or search finishes, whether it worked or
    ''' failed.
    ''' </summary>
    Dim _Espera_Circular As S9_Funcoes.Espera_Circular
    Dim _Ultima_Verificacao_Ultima_Compra As Date?

#End Region ' Propriedades

#Region "Construtores"

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region ' Construtores

#Region "Metodos"

#Region "Loaded"

    ''' <summary>
    ''' Loaded can be raised again each time the control re-enters the visual tree, so the guard
    ''' below keeps the routed handler from being attached more than once.
    ''' </summary>
    Private Sub UC_ProdServ_Precos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        ' A Static local keeps its value between calls for this instance, so it acts as a
        ' per-control "already ran" flag.
        Static Dim Carregado As Boolean = False

        ' Nao deixar executar mais de uma vez
        If Carregado Then
            Exit Sub
        End If
        ' The flag is set before the handler is added, so any later Loaded returns at the check
        ' above.
        Carregado = True

        ' addhandlers
        Grid_Precos.AddHandler(JaltaRioControls.JaltaRioTextBoxNumerico.Valor_ChangedEvent, New RoutedEventHandler(AddressOf Grid_Precos_Valor_Changed))

    End Sub

    ''' <summary>
    ''' Attached in the Loaded handler to receive Valor_ChangedEvent bubbling up from any
    ''' JaltaRioTextBoxNumerico inside Grid_Precos.
    ''' </summary>
    Private Sub Grid_Precos_Valor_Changed(sender As Object, e As RoutedEventArgs)

    End Sub

#End Region ' Loaded

#Region "Botoes_Click"

#Region "B_Gravar_Precos_Click"

    ''' <summary>
    ''' If the permission check for changing "Prod_Serv" returns False for the current user, the
    ''' method exits and nothing is saved.
    ''' </summary>
    Private Sub B_Gravar_Precos_Click(sender As Object, e As RoutedEventArgs) Handles B_Gravar_Precos.Click

        If S9_Funcoes.Seguranca.Classe_Segurancas.Consultar_Seguranca(S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Ordem, "Prod_Serv", Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, B_Gravar_Precos, "", True) = False Then
            Exit Sub
        End If

        Gravar_Lista_Precos()

    End Sub

    ''' <summary>
    ''' This is an Async Sub, so callers do not wait for it. Exceptions from the save are caught
    ''' inside the task and kept as text instead of being raised here.
    ''' </summary>
    Private Async Sub Gravar_Lista_Precos()

        Dim Mensagem_Erro As String = ""
        ' It starts at -1 and is only shown when no error message was captured.
        Dim Quantidade_Registros As Integer = -1

        ' The save runs on the thread pool so the UI stays responsive. The lambda writes the two
        ' locals above, and they are read after the Await.
        Await Task.Run(Sub()
                           Try
                               Quantidade_Registros = Tela_Pai.Controlador_Produtos.Controlador_Precos.Gravar_Lista_Sync()
                           Catch ex As Exception
                               Mensagem_Erro = ex.Message
                           End Try
                       End Sub)

        ' The dialog work is marshalled to the UI thread, because the dialog needs the window
        ' objects of the parent screen.
        Await Dispatcher.InvokeAsync(Sub()
                                         _Espera_Circular = Nothing

                                         ' Success is judged only by the captured message being
                                         ' empty or whitespace. For example, a save returning 3
                                         ' shows "Registro(s) alterado(s): 3".
                                         If String.IsNullOrWhiteSpace(Mensagem_Erro) Then
                                             Call S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                                                            Tela_Pai.Tela_Em_Si,
                                                                            "Atenção",
                                                                            "Registro(s) alterado(s): " & Quantidade_Registros,
                                                                            Nothing, Nothing,
                                                                            False,
                                                                            "",
                                                                            S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                            Nothing,
                                                                            Nothing,
                                                                            Nothing,
                                                                            "",
                                                                            TextAlignment.Center,
                                                                            False,
                                                                            True,
                                                                            False)
                                         Else
                                             Call S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                                                            Tela_Pai.Tela_Em_Si,
                                                                            "Atenção",
                                                                            Mensagem_Erro,
                                                                            Nothing, Nothing,
                                                                            False,
                                                                            "",
                                                                            S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                            Nothing,
                                                                            Nothing,
                                                                            Nothing,
                                                                            "",
                                                                            TextAlignment.Center,
                                                                            False,
                                                                            True,
                                                                            False)
                                         End If
                                     End Sub)

    End Sub

#End Region '  B_Gravar_Precos_Click

#Region "Grid_Precos"

#Region "Grid_Precos_CellEditEnding"

    ''' <summary>
    ''' Handles edit ending for every column, but only acts on the "Novo Preço" column.
    ''' </summary>
    Private Sub Grid_Precos_CellEditEnding(sender As Object, e As DataGridCellEditEndingEventArgs) Handles Grid_Precos.CellEditEnding

        ' Columns whose header is not a String are ignored. Otherwise the header must match "Novo
        ' Preço" exactly.
        If TypeOf e.Column.Header Is String Then
            If e.Column.Header <> "Novo Preço" Then
                Exit Sub
            End If

            ' The row's DataContext is the bound price view item. It is Nothing when no search has
            ' filled the grid yet.
            Dim Preco As View_Prod_Serv_Altera_Preco = e.Row.DataContext

            ' Se nao foi pesquisado ainda, sai
            If Preco Is Nothing Then
                Exit Sub
            End If

            ' When Novo_Preco is zero, the controller is told to mark this item's entity as
            ' Modified. Any other value leaves its state untouched here.
            If Preco.Novo_Preco = 0D Then
                Tela_Pai.Controlador_Produtos.Controlador_Precos.Altera_Situacao_Entidade(Preco, EntityState.Modified)
            End If
        End If

    End Sub

#End Region ' Grid_Precos_CellEditEnding

#End Region ' Grid_Precos

#Region "B_Refresh_Click"

    ''' <summary>
    ''' VB allows the handler to drop the sender and event arguments, since the Click event's
    ''' parameters are not used.
    ''' </summary>
    Private Sub B_Refresh_Click() Handles B_Refresh.Click

        Call Pesquisar()

    End Sub

#End Region ' B_Refresh_Click

#End Region ' Botoes_Click

#Region "Pesquisar"

    ''' <summary>
    ''' Unlike the save, the Try wraps the Await itself. An exception thrown inside the task is
    ''' raised again at the Await and caught here.
    ''' </summary>
    Private Async Sub Pesquisar()

        Dim Mensagem_Erro As String = ""
        Try
            Await Task.Run(Sub() Tela_Pai.Controlador_Produtos.Controlador_Precos.Pesquisar(True))
        Catch ex As Exception
            Mensagem_Erro = ex.Message
        End Try
        ' The indicator is cleared on the UI thread. A dialog appears only when the search failed,
        ' so a successful search shows no message.
        Await Dispatcher.InvokeAsync(Sub()
                                         _Espera_Circular = Nothing

                                         If Not String.IsNullOrWhiteSpace(Mensagem_Erro) Then
                                             Call S9_Funcoes.Dialogo.Exibir(Tela_Pai.Tela_Raiz,
                                                                            Tela_Pai.Tela_Em_Si,
                                                                            "Atenção",
                                                                            Mensagem_Erro,
                                                                            Nothing, Nothing,
                                                                            False,
                                                                            "",
                                                                            S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno,
                                                                            Nothing,
                                                                            Nothing,
                                                                            Nothing,
                                                                            "",
                                                                            TextAlignment.Center,
                                                                            False,
                                                                            True,
                                                                            False)
                                         End If
                                     End Sub)

    End Sub

#End Region ' Pesquisar

#End Region ' Metodos

End Class

#End Region ' Partial Public Class UC_ProdServ_Precos_
