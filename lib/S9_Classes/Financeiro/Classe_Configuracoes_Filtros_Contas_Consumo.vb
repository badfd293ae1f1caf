Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the consumption bills search (Tela_Contas_Consumo_Busca_Filtro): the issue date, the entry date
''' and the supplier, kept for the user by Gravar_Lista; Limpar_Propriedades goes back to no filter.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Contas_Consumo
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New(Carregar As Boolean)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, "Busca_Contas_Consumo", "", Carregar)
        If Valor_Campo_Tipado("Ordem_Cli_For", 0) <> 0 Then Detalhe_Cli_For.Valor_Salvar = Valor_Campo_Tipado("Ordem_Cli_For", 0)
        AddHandler Detalhe_Cli_For.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Cli_For") = CInt(Val(If(Detalhe_Cli_For.Valor_Salvar, 0)))
    End Sub

    Private Function Data(Campo As String) As Date?
        Dim Valor = Valor_Campo(Campo)
        Dim Lida As Date
        If Valor Is Nothing OrElse Not Date.TryParse(CStr(Valor), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Lida) Then Return Nothing
        Return Lida.Date
    End Function

    Public Property Data_Emissao As Date?
        Get
            Return Data("Data_Emissao")
        End Get
        Set(value As Date?)
            Valor_Campo("Data_Emissao") = If(value.HasValue, value.Value.ToString("yyyy-MM-dd"), Nothing)
        End Set
    End Property

    Public Property Data_Entrada As Date?
        Get
            Return Data("Data_Entrada")
        End Get
        Set(value As Date?)
            Valor_Campo("Data_Entrada") = If(value.HasValue, value.Value.ToString("yyyy-MM-dd"), Nothing)
        End Set
    End Property

    ''' <summary>Back to no filter: any date and supplier.</summary>
    Public Sub Limpar_Propriedades()
        Data_Emissao = Nothing
        Data_Entrada = Nothing
        Detalhe_Cli_For.Inicializar()
        Valor_Campo("Ordem_Cli_For") = 0
    End Sub

    ''' <summary>Narrows the bills of the query by the filters set.</summary>
    Public Function Aplicar(Consulta As IQueryable(Of Contas_Consumo_Detalhe)) As IQueryable(Of Contas_Consumo_Detalhe)
        Dim Fornecedor = CInt(Val(If(Detalhe_Cli_For.Valor_Salvar, 0)))
        If Fornecedor <> 0 Then Consulta = Consulta.Where(Function(C) C.Ordem_Cli_For = Fornecedor)
        If Data_Emissao.HasValue Then
            Dim De = Data_Emissao.Value, Ate = Data_Emissao.Value.AddDays(1)
            Consulta = Consulta.Where(Function(C) C.Data_Emissao >= De AndAlso C.Data_Emissao < Ate)
        End If
        If Data_Entrada.HasValue Then
            Dim De = Data_Entrada.Value, Ate = Data_Entrada.Value.AddDays(1)
            Consulta = Consulta.Where(Function(C) C.Data_Entrada >= De AndAlso C.Data_Entrada < Ate)
        End If
        Return Consulta
    End Function

End Class
