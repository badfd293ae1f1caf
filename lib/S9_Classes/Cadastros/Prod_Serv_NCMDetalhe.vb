Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' A product without NCM (or a service without NBS) as the tax burden screen lists it to be given one: the product
''' (Associacao_Prod_Serv) and the NCM or NBS code chosen for it (Associacao_NCM, Associacao_NBS; Valor_Salvar is the
''' code's key).
''' </summary>
Public Class Prod_Serv_NCMDetalhe
    Inherits BindableBase

    Public ReadOnly Property Associacao_Prod_Serv As New Detalhes_Sub_Tabela(Of Prod_Serv)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Associacao_NCM As New Detalhes_Sub_Tabela(Of NCM)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Associacao_NBS As New Detalhes_Sub_Tabela(Of NBS)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New(Produto As Prod_Serv)
        With Associacao_Prod_Serv
            .Desabilita_Buscas = True
            .Valor_Salvar = Produto.Ordem
            .Valor_Chave = Produto.Codigo
            .Valor_Detalhe = Produto.Nome
            .Desabilita_Buscas = False
        End With
        AddHandler Associacao_NCM.PropertyChanged, Sub() Envia_Propriedade_Alterada("Codigo_Nome_NCM")
        AddHandler Associacao_NBS.PropertyChanged, Sub() Envia_Propriedade_Alterada("Codigo_Nome_NBS")
    End Sub

    Public ReadOnly Property Ordem_Prod_Serv As Integer
        Get
            Return CInt(Associacao_Prod_Serv.Valor_Salvar)
        End Get
    End Property

    Public ReadOnly Property Codigo_Nome_Prod_Serv As String
        Get
            Return Codigo_Nome(Associacao_Prod_Serv)
        End Get
    End Property

    Public ReadOnly Property Codigo_Nome_NCM As String
        Get
            Return Codigo_Nome(Associacao_NCM)
        End Get
    End Property

    Public ReadOnly Property Codigo_Nome_NBS As String
        Get
            Return Codigo_Nome(Associacao_NBS)
        End Get
    End Property

    Private Shared Function Codigo_Nome(Associacao As Detalhes_Sub_Tabela) As String
        If Associacao.Valor_Chave Is Nothing Then Return ""
        Return CStr(Associacao.Valor_Chave) & " - " & CStr(Associacao.Valor_Detalhe)
    End Function

End Class
