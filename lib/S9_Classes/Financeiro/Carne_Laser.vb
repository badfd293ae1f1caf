''' <summary>
''' Layout of the payment booklet printed on a laser printer: the slips (JaltaRio_Boletos.Boleto) one after the
''' other without a page each, every one with its installment's due date, value, our number, payer and typeable
''' line.
''' </summary>
Public Class Carne_Laser
    Inherits Modelo_Relatorio

    Public ReadOnly Property Beneficiario As New Campo_Relatorio("Beneficiário", "", "Beneficiario_Info.Nome")
    Public ReadOnly Property Agencia As New Campo_Relatorio("Agência", "", "Beneficiario_Info.Agencia")
    Public ReadOnly Property Codigo_Beneficiario As New Campo_Relatorio("Código do Beneficiário", "", "Beneficiario_Info.Codigo")
    Public ReadOnly Property Vencimento As New Campo_Relatorio("Vencimento", "dd/MM/yyyy", "Boleto_Info.Data_Vencimento")
    Public ReadOnly Property Numero_Documento As New Campo_Relatorio("Nº do Documento", "", "Boleto_Info.Numero_Documento")
    Public ReadOnly Property Nosso_Numero As New Campo_Relatorio("Nosso Número", "", "Nosso_Numero_Completo")
    Public ReadOnly Property Valor_Documento As New Campo_Relatorio("Valor do Documento", "N2", "Boleto_Info.Valor_Documento")
    Public ReadOnly Property Pagador As New Campo_Relatorio("Pagador", "", "Pagador_Info.Nome")
    Public ReadOnly Property Instrucoes As New Campo_Relatorio("Instruções", "", "Boleto_Info.Instrucoes")
    Public ReadOnly Property Linha_Digitavel As New Campo_Relatorio("", "", "Linha_Digitavel")

    Public Sub New()
        MyBase.New("Carnê")
    End Sub

End Class
