Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the sales goals search: the branch (Detalhe_Filial_Filtro; none: all) and the
''' records per page. Gravar_Lista keeps them for the user; Limpar_Propriedades goes back to the defaults.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Meta_Vendas
    Inherits Classe_Configuracoes_Filtros

    Public Sub New(Carregar As Boolean)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, "Busca_Meta_Vendas", "", Carregar)
        Dim Filial = Valor_Campo_Tipado("Ordem_Filial", 0)
        If Filial <> 0 Then Detalhe_Filial_Filtro.Valor_Salvar = Filial
        AddHandler Detalhe_Filial_Filtro.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Filial") = CInt(If(Detalhe_Filial_Filtro.Valor_Salvar, 0))
    End Sub

    ''' <summary>The branch whose goals are listed (none: all).</summary>
    Public ReadOnly Property Detalhe_Filial_Filtro As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>Rows read per page of the search (0: the screen's own).</summary>
    Public Property Registros_Pagina As Integer
        Get
            Return Valor_Campo_Tipado("Registros_Pagina", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Registros_Pagina") = value
        End Set
    End Property

    ''' <summary>Back to the default filters: every branch, the screen's page size.</summary>
    Public Sub Limpar_Propriedades()
        Registros_Pagina = 0
        Detalhe_Filial_Filtro.Inicializar()
        Valor_Campo("Ordem_Filial") = 0
    End Sub

End Class
