' Filter panel for lot searches whose stock-only checkbox starts ticked. When the checkbox is
' toggled after loading, it calls Reseta_7_Segundos on the Buscar member of the enclosing
' Tela_Busca_Basicos screen.
Imports System.Windows
Imports S9_Classe_Dados
Class UC_Detalhe_Prod_Serv_Lote_Filtro_Busca
    Dim Carregado As Boolean = False
    Private Sub Detalhe_Loaded(a As Object, e As RoutedEventArgs) Handles Me.Loaded
        If Carregado = True Then Exit Sub
        Carregado = True


        ' Carregado is already True here, so if the box started unchecked this default check also
        ' runs the handler below.
        CheckBox_Somente_Com_Estoque.IsChecked = True

    End Sub


    Private Sub CheckBox_Somente_Com_Estoque_Checked(sender As Object, e As RoutedEventArgs) Handles CheckBox_Somente_Com_Estoque.Unchecked, CheckBox_Somente_Com_Estoque.Checked
        If Carregado = False Then Exit Sub
        JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of S9_Utilitarios_Dados.Tela_Busca_Basicos(Of S9_Classe_Dados.View_Prod_Serv_Lotes, S9_Classe_Dados.View_Prod_Serv_Lotes))(Me, Nothing).Buscar.Reseta_7_Segundos()
    End Sub

End Class
