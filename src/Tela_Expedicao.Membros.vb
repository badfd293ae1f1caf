Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

' The lot and serial-number searches of the expedition's reader fields, which the screen's constructor wires
' (AddHandler ... Clicou_Lupa) and no other file holds: the lots or serial numbers of the current item's
' product in the branch; the choice goes to the item through _Tela_Lote_Selecionou_Entidade and
' _Tela_Serie_Selecionou_Entidade.
Partial Public Class DockedScreen2

    Private Sub Campo_Insere_Lote_Clicou_Lupa(sender As Object, e As RoutedEventArgs)
        Dim Item = Controlador.Controlador_Movimento.Controlador_Itens.Linha
        If Item Is Nothing OrElse Item.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault() = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Informe o produto antes do lote.", Foco_Acessibilidade:=Campo_Insere_Codigo)
            Exit Sub
        End If
        Dim Ordem_Prod_Serv As Integer = Item.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()
        Dim Ordem_Filial As Integer = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        ' The filter panel's "with stock only" option is read by _Tela_Lote_Adiciona_Filtro.
        _UC_Filtro_Busca = New UC_Detalhe_Prod_Serv_Lote_Filtro_Busca
        _Tela_Lote = New Tela_Busca_Basicos(Of View_Prod_Serv_Lotes, View_Prod_Serv_Lotes)(Tela_Raiz, Tela_Em_Si, "Lotes - Busca", Campo_Insere_Lote, Nothing, Campo_Insere_Lote.Text, Nothing,
                                                                                            Function(L) L.Ordem_Prod_Serv = Ordem_Prod_Serv And L.Ordem_Filial = Ordem_Filial,
                                                                                            {"Lote", "Data_Validade", "Quantidade"}, "Lote", {"Lote", "Data_Validade", "Quantidade"},
                                                                                            Nothing, New Thickness(30, 25, 30, 25), Campo_Insere_Lote, False, False, Nothing, Nothing,
                                                                                            Ambiente.Estilo_Borda_Fundo_Modulos.Movimento, 0, True, True, True, "", _UC_Filtro_Busca)
    End Sub

    Private Sub Campo_Insere_Serie_Clicou_Lupa(sender As Object, e As RoutedEventArgs)
        Dim Item = Controlador.Controlador_Movimento.Controlador_Itens.Linha
        If Item Is Nothing OrElse Item.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault() = 0 Then
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "Informe o produto antes da série.", Foco_Acessibilidade:=Campo_Insere_Codigo)
            Exit Sub
        End If
        Dim Ordem_Prod_Serv As Integer = Item.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()
        Dim Ordem_Filial As Integer = CInt(Ambiente.Filial_Atual.Instancia.Ordem)
        _Tela_Serie = New Tela_Busca_Basicos(Of View_Prod_Serv_Series, View_Prod_Serv_Series)(Tela_Raiz, Tela_Em_Si, "Séries - Busca", Campo_Insere_Serie, Nothing, Campo_Insere_Serie.Text, Nothing,
                                                                                              Function(S) S.Ordem_Prod_Serv = Ordem_Prod_Serv And S.Ordem_Filial = Ordem_Filial,
                                                                                              {"Serie"}, "Serie", {"Serie"})
    End Sub

End Class
