Imports S9_Classes
Imports Xunit

Public Class Documentos_Autorizados_XML_Testes

    <Fact>
    Public Sub Cpf_e_cnpj_so_valem_com_os_digitos_verificadores_certos()
        Assert.True(Classe_Documentos_Autorizados_XML.Documento_Valido("52998224725"))
        Assert.True(Classe_Documentos_Autorizados_XML.Documento_Valido("11222333000181"))
        Assert.False(Classe_Documentos_Autorizados_XML.Documento_Valido("52998224724"))
        Assert.False(Classe_Documentos_Autorizados_XML.Documento_Valido("11222333000180"))
        Assert.False(Classe_Documentos_Autorizados_XML.Documento_Valido("11111111111"))
        Assert.False(Classe_Documentos_Autorizados_XML.Documento_Valido("1234567"))
    End Sub

End Class
