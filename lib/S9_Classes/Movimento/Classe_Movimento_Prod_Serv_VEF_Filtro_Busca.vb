Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the delivery screen's search of future-delivery sales: the customer (Detalhe_Cli_For, by its code
''' in Valor_Chave), the sale's number and the period of the sale (each Nothing: no limit).
''' </summary>
Public Class Classe_Movimento_Prod_Serv_VEF_Filtro_Busca
    Inherits BindableBase

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    Public Property Numero_Sequencia As Long?
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?

End Class
