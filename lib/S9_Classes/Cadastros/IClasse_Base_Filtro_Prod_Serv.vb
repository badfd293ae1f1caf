Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' A controller that applies something to the products of a classification (class, subclass, group, family,
''' manufacturer and the three free search fields) chosen in the product selection panel: Filtra_Ordem_Prod_Serv does it
''' for the products chosen and raises Filtrou_Prod_Serv with how many there were.
''' </summary>
Public Interface IClasse_Base_Filtro_Prod_Serv

    Event Filtrou_Prod_Serv(Qtde As Long)

    ReadOnly Property Detalhe_Classe As Detalhes_Sub_Tabela(Of Classes)
    ReadOnly Property Detalhe_SubClasse As Detalhes_Sub_Tabela(Of Subclasses)
    ReadOnly Property Detalhe_Grupo As Detalhes_Sub_Tabela(Of Grupos)
    ReadOnly Property Detalhe_Familia As Detalhes_Sub_Tabela(Of Familias)
    ReadOnly Property Detalhe_Fabricante As Detalhes_Sub_Tabela(Of Fabricantes)
    ReadOnly Property Detalhe_Pesquisa1 As Detalhes_Sub_Tabela(Of Pesquisa1)
    ReadOnly Property Detalhe_Pesquisa2 As Detalhes_Sub_Tabela(Of Pesquisa2)
    ReadOnly Property Detalhe_Pesquisa3 As Detalhes_Sub_Tabela(Of Pesquisa3)

    Sub Filtra_Ordem_Prod_Serv()

End Interface
