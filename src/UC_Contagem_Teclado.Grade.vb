Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes

Partial Public Class UC_Contagem_Teclado

    Private WithEvents _Tela_Grade_Estoque As Tela_Detalhe_Tipo_Prod_Grade

    ''' <summary>
    ''' F4, with a grade product found, lists its grade with each item's stock at the branch (Tela_Detalhe_Tipo_Prod_Grade);
    ''' the item chosen becomes the code counted.
    ''' </summary>
    Private Sub Grade_Estoque_PreviewKeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        If e.Key <> Key.F4 Then Exit Sub
        Dim Produto = Tela_Pai.Controlador_Contagem.Controlador_Contagem_Produtos.Produto_Atual
        If Produto Is Nothing OrElse Produto.Ordem = 0 OrElse Produto.Tipo <> Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Grade) Then Exit Sub
        e.Handled = True
        _Tela_Grade_Estoque = New Tela_Detalhe_Tipo_Prod_Grade(Produto)
        Modulo_Animacoes.Exibir_Tela(_Tela_Grade_Estoque, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub _Tela_Grade_Estoque_Selecionou_Entidade(Entidade_Selecionada As IEnumerable(Of Object)) Handles _Tela_Grade_Estoque.Selecionou_Entidade
        Dim Item = TryCast(Entidade_Selecionada.FirstOrDefault(), Prod_Serv_Grade)
        If Item Is Nothing Then Exit Sub
        Busca_Produto.Text = Item.Codigo
        Busca_Produto.Focus()
    End Sub

End Class
