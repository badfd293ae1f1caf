''' <summary>
''' Layout of the bank slips printed on a laser printer: one slip a page (the rows are JaltaRio_Boletos.Boleto),
''' with the beneficiary, the payer, the title's data and texts, the typeable line and the barcode digits.
''' </summary>
Public Class Boleto_Laser
    Inherits Modelo_Relatorio

    Public ReadOnly Property Linha_Digitavel As New Campo_Relatorio("", "", "Linha_Digitavel")
    Public ReadOnly Property Local_Pagamento As New Campo_Relatorio("Local de Pagamento", "", "Beneficiario_Info.Cidade")
    Public ReadOnly Property Vencimento As New Campo_Relatorio("Vencimento", "dd/MM/yyyy", "Boleto_Info.Data_Vencimento")
    Public ReadOnly Property Beneficiario As New Campo_Relatorio("Beneficiário", "", "Beneficiario_Info.Nome")
    Public ReadOnly Property Documento_Beneficiario As New Campo_Relatorio("CNPJ", "", "Beneficiario_Info.Documento")
    Public ReadOnly Property Agencia As New Campo_Relatorio("Agência", "", "Beneficiario_Info.Agencia")
    Public ReadOnly Property Codigo_Beneficiario As New Campo_Relatorio("Código do Beneficiário", "", "Beneficiario_Info.Codigo")
    Public ReadOnly Property Data_Documento As New Campo_Relatorio("Data do Documento", "dd/MM/yyyy", "Boleto_Info.Data_Documento")
    Public ReadOnly Property Numero_Documento As New Campo_Relatorio("Nº do Documento", "", "Boleto_Info.Numero_Documento")
    Public ReadOnly Property Carteira As New Campo_Relatorio("Carteira", "", "Beneficiario_Info.Carteira")
    Public ReadOnly Property Nosso_Numero As New Campo_Relatorio("Nosso Número", "", "Nosso_Numero_Completo")
    Public ReadOnly Property Valor_Documento As New Campo_Relatorio("Valor do Documento", "N2", "Boleto_Info.Valor_Documento")
    Public ReadOnly Property Desconto As New Campo_Relatorio("(-) Desconto", "N2", "Boleto_Info.Valor_Desconto")
    Public ReadOnly Property Mora_Multa As New Campo_Relatorio("(+) Mora / Multa", "N2", "Boleto_Info.Valor_Mora_Multa")
    Public ReadOnly Property Instrucoes As New Campo_Relatorio("Instruções", "", "Boleto_Info.Instrucoes")
    Public ReadOnly Property Demonstrativo As New Campo_Relatorio("Demonstrativo", "", "Boleto_Info.Demonstrativo")
    Public ReadOnly Property Pagador As New Campo_Relatorio("Pagador", "", "Pagador_Info.Nome")
    Public ReadOnly Property Documento_Pagador As New Campo_Relatorio("CPF/CNPJ", "", "Pagador_Info.Documento")
    Public ReadOnly Property Endereco_Pagador As New Campo_Relatorio("Endereço", "", "Pagador_Info.Endereco_Logradouro")
    Public ReadOnly Property Cidade_Pagador As New Campo_Relatorio("Cidade", "", "Pagador_Info.Cidade")
    Public ReadOnly Property UF_Pagador As New Campo_Relatorio("UF", "", "Pagador_Info.UF")
    Public ReadOnly Property Cep_Pagador As New Campo_Relatorio("CEP", "", "Pagador_Info.Cep")
    Public ReadOnly Property Codigo_Barras As New Campo_Relatorio("Código de Barras", "", "Codigo_Barras")

    Public Sub New()
        MyBase.New("Boleto")
        Quebrar_Pagina = True
    End Sub

End Class
