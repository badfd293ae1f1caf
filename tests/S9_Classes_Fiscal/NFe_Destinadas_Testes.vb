Imports System.Xml.Linq
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class NFe_Destinadas_Testes

    ''' <summary>A note received is listed with its number, series and state from its key and its issuer from the summary.</summary>
    <Fact>
    Public Sub Nota_Recebida_Leva_Numero_Serie_Estado_E_Emitente()
        Dim Nota As New NFe_Destinadas_Notas With {.Chave_NFe = "35240312345678000195550010000012341876543210"}
        Dim Resumo = XDocument.Parse("<resNFe xmlns=""http://www.portalfiscal.inf.br/nfe""><chNFe>" & Nota.Chave_NFe & "</chNFe><CNPJ>12345678000195</CNPJ>" &
                                     "<xNome>FORNECEDOR</xNome><dhEmi>2024-03-05T10:00:00-03:00</dhEmi><tpNF>1</tpNF><vNF>150.25</vNF><cSitNFe>1</cSitNFe></resNFe>")

        Classe_NFe_Destinadas_Notas.Preencher_Emitente(Nota, Resumo)

        Assert.Equal({"1234", "1", "SP", "S"}, {Nota.Numero, Nota.Serie, Nota.Abreviacao_Estado_Terceiro, Nota.Abreviacao_Tipo_NFe})
        Assert.Equal({"12345678000195", "FORNECEDOR"}, {Nota.ID_Terceiro, Nota.Nome_Terceiro})
        Assert.Equal(150.25D, Nota.Valor_Final)
        Assert.Equal(#2024-03-05#, Nota.Data_Emissao_ISTR.Value.Date)
    End Sub

End Class
