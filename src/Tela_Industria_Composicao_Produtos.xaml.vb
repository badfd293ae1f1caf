' Screen where the user picks a product and saves its composition. One
' Classe_Industria_Composicao_Produtos instance is the data context, so the bindings and the child
' controls share its state. The product search goes through the controller's Detalhe_Produto, and
' saving goes through its Gravar.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls

Partial Public Class Tela_Industria_Composicao_Produtos
    Inherits JaltaRioTela_Acoplavel

    Private Popup_Ajuda As Ajuda_Composicao_Produto

    ''' <summary>The product chosen and its components (Classe_Industria_Composicao_Produtos).</summary>
    Public ReadOnly Property Controlador As New S9_Classes.Classe_Industria_Composicao_Produtos

    Public Sub New()
        InitializeComponent()
        ' Child controls, such as the composition list, reach this same instance through Tela_Pai.
        DataContext = Controlador
    End Sub

    Private Sub Busca_Produto_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Busca_Produto.Clicou_Lupa
        Controlador.Detalhe_Produto.Selecionar(Tela_Raiz, Tela_Em_Si, "Produtos - Busca", Busca_Produto, False, Busca_Produto.Text)
    End Sub

    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao
        Try
            Controlador.Gravar()
        Catch ex As Exception
            ' Flagging the error tells B_Gravar that the save failed, and the message is then
            ' shown with focus returned to the product search.
            e.Ocorreu_Erro = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message, Foco_Acessibilidade:=Busca_Produto)
        End Try
    End Sub

    Private Sub B_Ajuda_Composicao_Produto_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Composicao_Produto.MouseUp

        ' A popup is built only when none exists or the last one has closed, so repeated clicks
        ' don't open duplicates.
        If Popup_Ajuda Is Nothing OrElse Popup_Ajuda.Situacao = JaltaRioPopup_Situacao.Fechado Then

            Popup_Ajuda = New Ajuda_Composicao_Produto
            Popup_Ajuda.Mostrar(Me, B_Ajuda_Composicao_Produto, Nothing)

        End If
    End Sub
End Class
