Imports JaltaRio_Funcoes.Ex_Enumeradores

''' <summary>
''' The filters of the product search of a service order's parts line: products only (every kind but services), 20 a page, kept
''' apart from the other searches' filters.
''' </summary>
Public Class Classe_ProdServ_Filtros_OS_Produtos
    Inherits Classe_ProdServ_Filtros_Avancados

    Public Sub New()
        MyBase.New(Tipo_Busca_Avancada_Prod_Serv.Movimento, "Ordem_Servico_Produtos", True)
    End Sub

    ''' <summary>Back to the filters of the order's parts line.</summary>
    Public Overrides Sub Limpar_Propriedades()
        MyBase.Limpar_Propriedades()
        Tipo_Servico = False
        Permitir_Servico = False
        Tipo_Prod_Serv = CStr(Ler_Codigo(Tipo_Item.Produto))
        Registros_Pagina = 20
    End Sub

End Class
