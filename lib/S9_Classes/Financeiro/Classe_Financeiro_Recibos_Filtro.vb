Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the receipts search: branch, customer/supplier, employee who issued it, issue dates, number.
''' </summary>
Public Class Classe_Financeiro_Recibos_Filtro
    Inherits BindableBase

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Recibos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cli_For As New Detalhes_Sub_Tabela(Of Cli_For, Recibos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios, Recibos)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public Property Data_Inicial As Date?
    Public Property Data_Final As Date?
    Public Property Numero As Integer

    ''' <summary>Clears every filter.</summary>
    Public Sub Limpar()
        Detalhe_Filial.Inicializar()
        Detalhe_Cli_For.Inicializar()
        Detalhe_Funcionario.Inicializar()
        Data_Inicial = Nothing
        Data_Final = Nothing
        Numero = 0
        Envia_Propriedade_Alterada("")
    End Sub

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return If(Detalhe.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe.Valor_Salvar), 0, CInt(Detalhe.Valor_Salvar))
    End Function

    ''' <summary>Narrows the receipts of the query by the filters set.</summary>
    Public Function Aplicar(Consulta As IQueryable(Of Recibos)) As IQueryable(Of Recibos)
        If Numero > 0 Then
            Dim N = Numero
            Return Consulta.Where(Function(R) R.Ordem = N)
        End If
        Dim Filial = Ordem(Detalhe_Filial), Cli_For = Ordem(Detalhe_Cli_For), Funcionario = Ordem(Detalhe_Funcionario)
        If Filial <> 0 Then Consulta = Consulta.Where(Function(R) R.Ordem_Filial = Filial)
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(R) R.Ordem_Cli_For = Cli_For)
        If Funcionario <> 0 Then Consulta = Consulta.Where(Function(R) R.Ordem_Funcionario = Funcionario)
        If Data_Inicial.HasValue Then
            Dim De = Data_Inicial.Value.Date
            Consulta = Consulta.Where(Function(R) R.Data_Recibo >= De)
        End If
        If Data_Final.HasValue Then
            Dim Ate = Data_Final.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(R) R.Data_Recibo < Ate)
        End If
        Return Consulta
    End Function

End Class
