Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' Products tab of the transfer between branches: the item entry header (the transfer's own
''' header control) over the list of items transferred; Editar loads the selected item into the
''' header, Remover marks the selected items removed. An effected transfer can't be changed.
''' </summary>
Public Class UC_Transferencia_Filiais_Produtos

    Private _Tela_Pai As Tela_Transferencia_Entre_Filiais
    Private _UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_Transferencia

    ''' <summary>The transfer screen; setting it builds the item entry header over its controller.</summary>
    Public Property Tela_Pai As Tela_Transferencia_Entre_Filiais
        Get
            Return _Tela_Pai
        End Get
        Set(value As Tela_Transferencia_Entre_Filiais)
            _Tela_Pai = value
            If _UC_Prod_Serv_Cabecalho Is Nothing AndAlso value IsNot Nothing Then
                Dim Configuracoes As New UC_Movimento_Prod_Serv_Cabecalho.Movimento_Prod_Serv_Cabecalho_Configuracoes
                Configuracoes.TEXTO_LABEL_PROD_SERV = "Produtos"
                ' The transfer has no lot or serial panel (Mostrar_Lotes, Mostrar_Series): they are typed on the item's line.
                Configuracoes.PRODUTO_LOTE_UM_POR_LINHA = True
                Configuracoes.PRODUTO_SERIE_UM_POR_LINHA = True
                _UC_Prod_Serv_Cabecalho = New UC_Movimento_Prod_Serv_Cabecalho_Transferencia(Me, Configuracoes, value.Tela_Raiz, value.Tela_Em_Si, False)
                Grid_Container_Cabecalho.Children.Add(_UC_Prod_Serv_Cabecalho)
            End If
        End Set
    End Property

    Public ReadOnly Property UC_Prod_Serv_Cabecalho As UC_Movimento_Prod_Serv_Cabecalho_Transferencia
        Get
            Return _UC_Prod_Serv_Cabecalho
        End Get
    End Property

    ''' <summary>Loads Linha into the entry header to be changed.</summary>
    Public Sub Editar_Prod_Serv(Linha As Movimento_Item_Saida)

        If Linha Is Nothing Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Editar", "Selecione um produto para editar.", Retorno_Foco:=PART_Editar)
        ElseIf Transferencia_Efetivada() Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Esta transferência já foi efetivada e não pode ser editada.", Retorno_Foco:=PART_Editar)
        Else
            Tela_Pai.Controlador.Controlador_Itens.Edita_Linha(Linha)
            _UC_Prod_Serv_Cabecalho.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))
            Funcoes.Limpa_Mensagens_Erro(Me)
        End If

    End Sub

    Private Function Transferencia_Efetivada() As Boolean
        Return Tela_Pai.Controlador.Linha.Efetivado_Estoque OrElse Tela_Pai.Controlador.Linha.Efetivado_Financeiro
    End Function

    Private Sub PART_Editar_Click(sender As Object, e As RoutedEventArgs) Handles PART_Editar.Click
        Editar_Prod_Serv(TryCast(Grid_Produtos.SelectedItem, Movimento_Item_Saida))
    End Sub

    ''' <summary>The serial numbers or the lots of the item double-clicked, over the transfer.</summary>
    Private Sub Grid_Produtos_MouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Grid_Produtos.MouseDoubleClick
        Dim Item = TryCast(Grid_Produtos.SelectedItem, Movimento_Item_Saida)
        If Item Is Nothing Then Exit Sub
        Dim Tela As UserControl
        If Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Serie.Count > 0 Then
            Tela = New UC_Transferencia_Entre_Filiais_Visualizar_Series(Tela_Pai, Item)
        ElseIf Item.Linha_Banco_Dados.NView_Movimento_Prod_Serv_Lote.Count > 0 Then
            Tela = New UC_Transferencia_Filiais_Visualizar_Lotes(Tela_Pai, Item)
        Else
            Exit Sub
        End If
        Modulo_Animacoes.Exibir_Tela(Tela, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, True, 300, 0, True, Nothing, Nothing, True, Nothing)
    End Sub

    Private Sub PART_Remover_Click(sender As Object, e As RoutedEventArgs) Handles PART_Remover.Click

        If Grid_Produtos.SelectedItems.Count = 0 Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um produto para remover.", Retorno_Foco:=PART_Remover)
            Exit Sub
        End If
        If Transferencia_Efetivada() Then
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", "Esta transferência já foi efetivada e não pode ser alterada.", Retorno_Foco:=PART_Remover)
            Exit Sub
        End If

        ' The selection is copied first: removing rows changes SelectedItems while it is read.
        For Each Item In Grid_Produtos.SelectedItems.Cast(Of Movimento_Item).ToList()
            Tela_Pai.Controlador.Controlador_Itens.Marca_Linha_Excluida(Item)
        Next

    End Sub

End Class
