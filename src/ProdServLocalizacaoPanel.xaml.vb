Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' Location tab of the products screen: where the product is kept in each branch (the rows of
''' Classe_ProdServ_Localizacoes of the product shown). A row is added or edited in
''' UC_ProdServ_Localizacao_Nova_Localizacao and removed here.
''' </summary>
Public Class ProdServLocalizacaoPanel

    Public Property Tela_Pai As Tela_ProdServ

    Private _Controlador As Classe_ProdServ_Localizacoes

    ''' <summary>The locations of the product shown by the screen, read again when the product changes.</summary>
    Public ReadOnly Property Controlador As Classe_ProdServ_Localizacoes
        Get
            Dim Ordem = If(Tela_Pai Is Nothing OrElse Tela_Pai.Controlador_Produtos.Linha Is Nothing, 0, Tela_Pai.Controlador_Produtos.Linha.Ordem)
            If _Controlador Is Nothing OrElse _Controlador.Ordem_Prod_Serv <> Ordem Then
                _Controlador = New Classe_ProdServ_Localizacoes(Ordem)
                If Ordem <> 0 Then _Controlador.Pesquisar()
                DataContext = _Controlador
            End If
            Return _Controlador
        End Get
    End Property

    Private Sub Me_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        If IsVisible AndAlso Tela_Pai IsNot Nothing Then DataContext = Controlador
    End Sub

    Private Sub Abrir_Localizacao(Editando As Boolean)
        Dim Tela As New UC_ProdServ_Localizacao_Nova_Localizacao(Controlador, Editando)
        Tela.Tela_Pai = Me
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True)
    End Sub

    Private Sub Button_Adiciona_Localizacao_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adiciona_Localizacao.Click
        If Controlador.Ordem_Prod_Serv = 0 Then Exit Sub
        Controlador.Nova_Linha()
        Abrir_Localizacao(False)
    End Sub

    Private Sub Button_Edita_Localizacao_Click(sender As Object, e As RoutedEventArgs) Handles Button_Edita_Localizacao.Click, Lista_Localizacoes.MouseDoubleClick
        Dim Item = TryCast(Lista_Localizacoes.SelectedItem, View_Prod_Serv_Localizacoes)
        If Item Is Nothing Then Exit Sub
        Dim Ordem = Item.Ordem
        If Controlador.Acha1(Function(L) L.Ordem = Ordem) Then Abrir_Localizacao(True)
    End Sub

    Private Sub Button_Remove_Localizacao_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remove_Localizacao.Click
        Dim Item = TryCast(Lista_Localizacoes.SelectedItem, View_Prod_Serv_Localizacoes)
        If Item Is Nothing Then Exit Sub
        Try
            Dim Ordem = Item.Ordem
            If Controlador.Acha1(Function(L) L.Ordem = Ordem) Then
                Controlador.Apagar_Linha()
                Tela_Pai.Grava_Log("Apagou uma localização. Ordem: " & Ordem, S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log.Excluir)
            End If
        Catch ex As Exception
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", ex.Message)
        End Try
    End Sub

End Class
