Imports S9_Classes
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit
Imports Grid = S9_Classes.Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Movimento_Conhecimento_Frete_Grid

Public Class Movimento_Entrada_Conhecimento_Frete_Testes

    <Fact>
    Public Sub Nota_De_Frete_Exige_Campos_E_Recusa_Repetida()
        Dim Frete As New Movimento_Conhecimento_Frete With {.Ordem_Frete = 3, .Ordem_CFOP = 7, .Valor = 45.5D, .ICMS_CST = "00"}
        Dim Documento As New Movimento_Documentos_Fiscais With {.Modelo = "57", .Serie = "1", .Numero = "120", .Data_Emissao = #2024-03-01#}
        Dim Outra As New Grid With {.Ordem_Movimento_Documentos_Fiscais = 9, .Transp_Codigo = "T1", .Modelo = "57", .Serie = "1", .Numero = "121"}

        Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Validar(Frete, Documento, {Outra}, "T1")

        Outra.Numero = "120"
        Dim Repetida = Assert.Throws(Of Valor_Ja_Esta_na_Lista)(Sub() Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Validar(Frete, Documento, {Outra}, "T1"))
        Assert.Equal("Modelo", Repetida.Nome_Campo)

        Frete.Valor = 0
        Dim Sem_Valor = Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Movimento_Documentos_Fiscais_Conhecimento_Frete.Validar(Frete, Documento, {}, "T1"))
        Assert.Equal("Valor", Sem_Valor.Nome_Campo)
    End Sub

End Class
