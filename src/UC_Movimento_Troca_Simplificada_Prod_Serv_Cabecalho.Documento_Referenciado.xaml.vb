' Builds an entry item from a referenced document. A fresh item line gets the movement's defaults,
' except salesperson 1, whose ordem, code and name come from the document's row. The two-argument
' overload is then called with True to fill the item. The regions declare nothing.
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Partial Public Class UC_Movimento_Troca_Simplificada_Prod_Serv_Cabecalho
    Inherits UC_Movimento_Prod_Serv_Cabecalho

#Region "Instanciação de Classes"

#End Region

#Region "Declaração de Variáveis"

#End Region

#Region "Propriedades"

#End Region

    Private Async Sub Atribui_Item_Entrada_Atraves_Documento_Referenciado(vDoc As Documento_Referenciado)
        Controlador_Movimento.Controlador_Itens.Nova_Linha()
        Controlador_Movimento.Controlador_Itens.Inicializa_Padroes_Linha(Controlador_Movimento.Linha.Ordem_Tabela_Preco, vDoc.Linha_Banco_Dados.Ordem_Vendedor, Controlador_Movimento.Controlador_Vendedor_2.Linha.Ordem, Controlador_Movimento.Controlador_Comissionado.Linha.Ordem, vDoc.Linha_Banco_Dados.Codigo_Vendedor, vDoc.Linha_Banco_Dados.Nome_Vendedor, Controlador_Movimento.Controlador_Vendedor_2.Linha.Codigo, Controlador_Movimento.Controlador_Vendedor_2.Linha.Nome, Controlador_Movimento.Controlador_Comissionado.Linha.Codigo, Controlador_Movimento.Controlador_Comissionado.Linha.Nome)
        Atribui_Item_Entrada_Atraves_Documento_Referenciado(vDoc, True)
        Await Task.Yield()
    End Sub

End Class
