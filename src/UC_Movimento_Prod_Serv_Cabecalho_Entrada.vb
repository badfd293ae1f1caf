' Overrides the header's completion of an add for entry movements, so that the seller and
' commission details set on an item survive the base reload. The three details are copied from the
' item before the base call. After that call, the percentage discount may be kept. The copied
' details are then written back onto the items controller's current line. Last, the promotional
' price check runs, focus moves on, and Trocar_Coringa is called.
Imports S9_Classes
Imports S9_Classe_Dados
Imports System.Windows.Input

Partial Public Class UC_Movimento_Prod_Serv_Cabecalho_Entrada
    Inherits UC_Movimento_Prod_Serv_Cabecalho

    'Recupera os dados via cabeçalho.
    Protected Overrides Async Function Concluir_Adicionar(Adicionar As Boolean, Item As Movimento_Item) As Task

        'DETALHES
#Region "Detalhes"

        'Detalhe vendedor
        Dim Chave_Vend1, Valor_Vend1 As Integer
        ' A missing value or a zero both leave Valor_Vend1 at 0, which the restore block reads as
        ' nothing to put back.
        Dim Detalhe_Vend1 As String = ""

        ' AndAlso stops the zero comparison from running on a missing value. Example: Valor_Salvar
        ' 5 with key 12 is saved here and later written back as 5 and 12.
        If Item.Detalhe_Vendedor1.Valor_Salvar IsNot Nothing AndAlso Item.Detalhe_Vendedor1.Valor_Salvar <> 0 Then
            Valor_Vend1 = Item.Detalhe_Vendedor1.Valor_Salvar
            Chave_Vend1 = Item.Detalhe_Vendedor1.Valor_Chave
            Detalhe_Vend1 = Item.Detalhe_Vendedor1.Valor_Detalhe
        End If


        Dim Chave_Vend2, Valor_Vend2 As Integer
        Dim Detalhe_Vend2 As String = ""

        ' Same capture for the second seller detail.
        If Item.Detalhe_Vendedor2.Valor_Salvar IsNot Nothing AndAlso Item.Detalhe_Vendedor2.Valor_Salvar <> 0 Then
            Valor_Vend2 = Item.Detalhe_Vendedor2.Valor_Salvar
            Chave_Vend2 = Item.Detalhe_Vendedor2.Valor_Chave
            Detalhe_Vend2 = Item.Detalhe_Vendedor2.Valor_Detalhe
        End If


        'Detalhe comissionado
        Dim Chave_Com, Valor_Com As Integer
        Dim Detalhe_Com As String = ""

        ' Same capture for the commission detail.
        If Item.Detalhe_Comissionado.Valor_Salvar IsNot Nothing AndAlso Item.Detalhe_Comissionado.Valor_Salvar <> 0 Then
            Valor_Com = Item.Detalhe_Comissionado.Valor_Salvar
            Chave_Com = Item.Detalhe_Comissionado.Valor_Chave
            Detalhe_Com = Item.Detalhe_Comissionado.Valor_Detalhe
        End If


#End Region

        'Recupera o controlador com os dados
        Await MyBase.Concluir_Adicionar(Adicionar, Item)


        'Aplica a regra de desconto do cliente
        If DirectCast(Me.Controlador_Movimento.Configuracoes_Movimento, Classe_Configuracoes_Tela_Entrada).MANTER_DESCONTO_PERC AndAlso
            Me.Controlador_Movimento.Controlador_Cli_For.Linha.Desconto = 0 Then

            ' Keeps the item's percentage only when the entry setting asks for it and the client
            ' or supplier line has a discount of 0. The DirectCast throws if the configuration is
            ' of another type.
            Me.Desconto_Perc_Mantido = Item.Desconto_Percentual

        End If


        'RESETA OS DETALHES 
#Region "DETALHES - RESET"

        'Detalhes vendedor
        If Valor_Vend1 <> 0 Then
            ' The values go onto the items controller's current line, not onto Item. They are
            ' written while Desabilita_Buscas is True, and it is set back to False after the three
            ' writes, so later edits run with it cleared.
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = True
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Salvar = Valor_Vend1
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Chave = Chave_Vend1
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Valor_Detalhe = Detalhe_Vend1
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor1.Desabilita_Buscas = False
        End If
        ' Same restore for the second seller, skipped when nothing was saved.
        If Valor_Vend2 <> 0 Then
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = True
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Salvar = Valor_Vend2
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Chave = Chave_Vend2
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Valor_Detalhe = Detalhe_Vend2
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Vendedor2.Desabilita_Buscas = False
        End If


        'detalhes comissionado
        If Valor_Com <> 0 Then
            ' Same restore for the commission detail, skipped when nothing was saved.
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Desabilita_Buscas = True
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Salvar = Valor_Com
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Chave = Chave_Com
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Valor_Detalhe = Detalhe_Com
            Me.Controlador_Movimento.Controlador_Itens.Linha.Detalhe_Comissionado.Desabilita_Buscas = False
        End If


#End Region


        'Novidade: Se o produto for Promocional, os dados são buscados na tabela 
        'de Ofertas.
        Me.Verificar_Preco_Promocional(Item.Linha_Banco_Dados.Ordem_Prod_Serv)


        'Assim que recupera os dados, o foco muda para o proximo controle em seq de tabulação 
        'Como chama automaticamente o proximo controle, nao precisa setar o parametro de focar
        Me.MoveFocus(New TraversalRequest(FocusNavigationDirection.Next))

        ' As the last step, after focus has moved, calls Trocar_Coringa for
        ' UC_Movimento_Detalhes_Resumo with Nothing for both arguments.
        Me._Tela_Pai.Trocar_Coringa(Of UC_Movimento_Detalhes_Resumo)(Nothing, Nothing)

    End Function

End Class
