Imports JaltaRio_Funcoes.Ex_Enumeradores

''' <summary>
''' The filters of the product search of a service order's services line: services only (Prod_Serv.Tipo V), 20 a page, kept
''' apart from the other searches' filters.
''' </summary>
Public Class Classe_ProdServ_Filtros_OS_Servicos
    Inherits Classe_ProdServ_Filtros_Avancados

    Public Sub New()
        MyBase.New(Tipo_Busca_Avancada_Prod_Serv.Movimento, "Ordem_Servico_Servicos", True)
    End Sub

    ''' <summary>Back to the filters of the order's services line.</summary>
    Public Overrides Sub Limpar_Propriedades()
        MyBase.Limpar_Propriedades()
        Tipo_Normal = False
        Tipo_Grade = False
        Tipo_Edicao = False
        Tipo_Lote = False
        Tipo_Serie = False
        Tipo_Servico = True
        Permitir_Servico = True
        Tipo_Prod_Serv = CStr(Ler_Codigo(Tipo_Item.Servico))
        Registros_Pagina = 20
    End Sub

End Class
