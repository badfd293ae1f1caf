' Runs the CFOP lookups for the product and service fields of the item bound as DataContext, then
' copies the chosen entry onto that item's database row. Both handlers open the search through the
' item's detail object, using screens reached two parent levels up through Tela_Pai. Once a
' selection is reported, its order, name and code values go into the matching product or service
' columns.
Imports S9_Classes
Imports S9_Utilitarios_Dados

Public Class UC_NFe_Complementar_Detalhes_Outros

    ''' <summary>
    ''' Cached parent screen; stays Nothing until first read through Tela_Pai or set from outside.
    ''' </summary>
    Private _Tela_Pai As UC_NFe_Complementar_Detalhes

    Public Property Tela_Pai() As UC_NFe_Complementar_Detalhes
        Get
            ' The visual tree is walked only while nothing is cached, so an explicit Set or an
            ' earlier successful lookup is reused.
            If _Tela_Pai Is Nothing Then _Tela_Pai = JaltaRio_Funcoes.Arvore_Visual.Localiza_Visual_Parent(Of UC_NFe_Complementar_Detalhes)(Me, Nothing)
            Return _Tela_Pai
        End Get
        Set(ByVal value As UC_NFe_Complementar_Detalhes)
            _Tela_Pai = value
        End Set
    End Property

    Private Sub CFOP_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles CFOP.Clicou_Lupa

        Dim EntradaItem As Movimento_Item_Entrada = Me.DataContext
        ' With no bound item or no CFOP detail object there is nothing to search, so the click is
        ' ignored.
        If EntradaItem Is Nothing OrElse EntradaItem.Detalhe_CFOP_Prod_NF Is Nothing Then Exit Sub

        ' Passes the text currently in the CFOP box and the CFOP control itself, with the root and
        ' own screen of the grandparent found through Tela_Pai.
        EntradaItem.Detalhe_CFOP_Prod_NF.Selecionar(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "CFOP - Busca",
                                                    Me.Valor_DA, Nothing, CFOP.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                    Nothing, CFOP, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                    Nothing, 0, True, True, True, "")
        ' The lambda captures EntradaItem, so the selection lands on the row of the item bound
        ' when the lookup was clicked.
        AddHandler EntradaItem.Detalhe_CFOP_Prod_NF.Selecionar_Selecionou_Entidade, Sub()
                                                                                        EntradaItem.Linha_Banco_Dados.Ordem_CFOP_Prod_NF = EntradaItem.Detalhe_CFOP_Prod_NF.Valor_Salvar
                                                                                        EntradaItem.Linha_Banco_Dados.Nome_CFOP_Prod_NF = EntradaItem.Detalhe_CFOP_Prod_NF.Valor_Detalhe
                                                                                        EntradaItem.Linha_Banco_Dados.Codigo_CFOP_Prod_NF = EntradaItem.Detalhe_CFOP_Prod_NF.Valor_Chave
                                                                                    End Sub

    End Sub

    Private Sub CFOP_Serv_Clicou_Lupa(ByVal sender As Object, ByVal e As JaltaRioControls.Clicou_LupaEventArgs) Handles CFOP_Serv.Clicou_Lupa

        Dim ServItem As Movimento_Item = Me.DataContext
        If ServItem Is Nothing OrElse ServItem.Detalhe_CFOP_Serv_NF Is Nothing Then Exit Sub

        ServItem.Detalhe_CFOP_Serv_NF.Selecionar(Tela_Pai.Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Pai.Tela_Em_Si, "CFOP - Busca",
                                                 Me.Valor_DA, Nothing, CFOP_Serv.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                 Nothing, CFOP_Serv, False, False, S9_Ambiente.Ambiente.Estilo_Borda_Fundo_Modulos.Padrao,
                                                 Nothing, 0, True, True, True, "")
        ' Mirrors the product handler but fills the service columns.
        AddHandler ServItem.Detalhe_CFOP_Serv_NF.Selecionar_Selecionou_Entidade, Sub()
                                                                                     ServItem.Linha_Banco_Dados.Ordem_CFOP_Serv_NF = ServItem.Detalhe_CFOP_Serv_NF.Valor_Salvar
                                                                                     ServItem.Linha_Banco_Dados.Nome_CFOP_Serv_NF = ServItem.Detalhe_CFOP_Serv_NF.Valor_Detalhe
                                                                                     ServItem.Linha_Banco_Dados.Codigo_CFOP_Serv_NF = ServItem.Detalhe_CFOP_Serv_NF.Valor_Chave
                                                                                 End Sub

    End Sub

End Class
