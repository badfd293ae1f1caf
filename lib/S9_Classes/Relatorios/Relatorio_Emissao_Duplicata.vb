''' <summary>
''' Layout of the printed invoices (duplicatas) of the accounts chosen: the issuing branch in the
''' header, then one invoice per account, each on its own page, with the debtor's address (the
''' screen points the address fields at the billing address when there is one).
''' </summary>
Public Class Relatorio_Emissao_Duplicata
    Inherits Modelo_Relatorio

    Public ReadOnly Property empresa As New Campo_Relatorio
    Public ReadOnly Property Endereco_Filial As New Campo_Relatorio
    Public ReadOnly Property Cidade_Estado As New Campo_Relatorio
    Public ReadOnly Property Cnpj_Filial As New Campo_Relatorio("CNPJ")
    Public ReadOnly Property Inscricao As New Campo_Relatorio("Inscrição Estadual")
    Public ReadOnly Property Fone As New Campo_Relatorio("Fone")
    Public ReadOnly Property data As New Campo_Relatorio("Data de Emissão")

    Public ReadOnly Property Numero As New Campo_Relatorio("Duplicata", "", "Ordem")
    Public ReadOnly Property Emissao As New Campo_Relatorio("Emissão", "dd/MM/yyyy", "Data_Emissao")
    Public ReadOnly Property Vencimento As New Campo_Relatorio("Vencimento", "dd/MM/yyyy", "Data_Vencimento")
    Public ReadOnly Property Valor As New Campo_Relatorio("Valor", "N2", "Valor_Total")
    Public ReadOnly Property Descricao As New Campo_Relatorio("Descrição", "", "Descricao")
    Public ReadOnly Property Codigo_Cli_For As New Campo_Relatorio("Sacado", "", "Codigo_Cliente")
    Public ReadOnly Property Endereco_Cli_For As New Campo_Relatorio("Endereço", "", "Endereco_Cli_For")
    Public ReadOnly Property Municipio_Cli_For As New Campo_Relatorio("Município", "", "Cidade_Cli_For")
    Public ReadOnly Property UF_Cli_For As New Campo_Relatorio("UF", "", "UF_Cli_For")
    Public ReadOnly Property Cep_Cli_For As New Campo_Relatorio("CEP", "", "Cep_Cli_For")
    Public ReadOnly Property Praca_Pagto As New Campo_Relatorio("Praça de Pagamento", "", "Cidade_Cli_For")

    Public Sub New()
        MyBase.New("Duplicata")
        Quebrar_Pagina = True
    End Sub

End Class
