' Shows a product's information, built around one Classe_Info_Prod object. The constructor creates
' that object from four values and makes it the control's DataContext, so the XAML bindings read
' from it. Escape and the back button both lead to Ocultar_Tela for this control, with no
' completion callback. Two grids react to sort changes by swapping a column's cell template, so
' the highlighted field matches the sort key.
Imports S9_Classes
Imports S9_Funcoes.Modulo_Animacoes
Imports System.Data.SqlClient
Imports System.Windows.Input

Partial Public Class UC_Informacoes_Produto

    ''' <summary>
    ''' Created once in the constructor and shared with the XAML as DataContext, so replacing it
    ''' means resetting DataContext too.
    ''' </summary>
    Dim Controlador As Classe_Info_Prod

    ''' <summary>
    ''' The four values go unchanged to Classe_Info_Prod; Ordem_Edicao is Long while the others are
    ''' Integer.
    ''' </summary>
    Public Sub New(ByVal Ordem_Prod_Serv As Integer, ByVal Ordem_Tamanho As Integer, ByVal Ordem_Cor As Integer, ByVal Ordem_Edicao As Long)

        InitializeComponent()
        Controlador = New Classe_Info_Prod(Ordem_Prod_Serv, Ordem_Tamanho, Ordem_Cor, Ordem_Edicao)
        Me.DataContext = Controlador

    End Sub

    Private Sub UC_Informacoes_Produto_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; only Escape keeps that flag, and every other key is set back to
        ' unhandled so it keeps routing.
        e.Handled = True

        Select Case e.Key

            Case Is = Key.Escape

                ' KeyEventArgs derives from RoutedEventArgs, so the key event can be passed
                ' straight into the click handler.
                Call B_Voltar_Click(sender, e)
            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Informacoes_Produto_Loaded(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Me.Loaded

    End Sub

    Private Sub B_Voltar_Click(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Voltar.Click

        Call Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)

    End Sub

    ''' <summary>
    ''' Acts only on template columns whose Header is exactly "Fornecedor": sorting by Codigo_For
    ''' picks the code-highlight template, and any other path on that column picks the name one;
    ''' FindResource throws if a key is missing.
    ''' </summary>
    Private Sub DataGrid_Produtos_Compras_Alterou_Ordenacao(ByVal sender As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Produtos_Compras.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim Coluna_Atual As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Fornecedor" Then

                If e.SortMemberPath = "Codigo_For" Then

                    Coluna_Atual.CellTemplate = Me.FindResource("Template_Fornecedor_Destaque_Codigo")

                Else

                    Coluna_Atual.CellTemplate = Me.FindResource("Template_Fornecedor_Destaque_Nome")

                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Same scheme for the "Cliente" column, keyed on Codigo_Cli.
    ''' </summary>
    Private Sub DataGrid_Produtos_Emprestados_Alterou_Ordenacao(ByVal sender As Object, ByVal e As JaltaRioControls.Alterou_OrdenacaoEventArgs) Handles DataGrid_Produtos_Emprestados.Alterou_Ordenacao

        If TypeOf e.Coluna Is JaltaRioControls.JaltaRioDataGridColuna_Template Then

            Dim Coluna_Atual As JaltaRioControls.JaltaRioDataGridColuna_Template = e.Coluna

            If e.Coluna.Header = "Cliente" Then

                If e.SortMemberPath = "Codigo_Cli" Then

                    Coluna_Atual.CellTemplate = Me.FindResource("Template_Cli_Destaque_Codigo")

                Else

                    Coluna_Atual.CellTemplate = Me.FindResource("Template_Cli_Destaque_Nome")

                End If

            End If

        End If

    End Sub

End Class
