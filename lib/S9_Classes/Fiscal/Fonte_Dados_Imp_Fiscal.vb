''' <summary>
''' The tax situations of an item in the fiscal printer (ECF): T taxed by ICMS, F tax substitution, I exempt, N not
''' taxed; for services S taxed by ISS, SF, SI and SN. Only the taxed ones ask for a rate.
''' </summary>
Public Class Fonte_Dados_Imp_Fiscal
    Implements IFonte_Dados_Basica(Of Fonte_Dados_Imp_Fiscal)

    Public Property Codigo As String
    Public Property Nome As String
    Public Property Configuracao As New Configuracoes_Tela_Imp_Fiscal

    Public Function Itens() As IEnumerable(Of Fonte_Dados_Imp_Fiscal) Implements IFonte_Dados_Basica(Of Fonte_Dados_Imp_Fiscal).Itens
        Dim Item = Function(Codigo As String, Nome As String, Percentual As Boolean) New Fonte_Dados_Imp_Fiscal With {
            .Codigo = Codigo, .Nome = Nome, .Configuracao = New Configuracoes_Tela_Imp_Fiscal With {.Configuracao = New Configuracoes_Tela_Imp_Fiscal.Opcoes With {.Exibir_Percentual = Percentual}}}
        Return {Item("T", "Tributado pelo ICMS", True), Item("F", "Substituição tributária", False), Item("I", "Isento", False), Item("N", "Não incidência", False),
                Item("S", "Tributado pelo ISS", True), Item("SF", "Substituição tributária (ISS)", False), Item("SI", "Isento (ISS)", False), Item("SN", "Não incidência (ISS)", False)}
    End Function

    ''' <summary>The situations of a product (T, F, I, N).</summary>
    Public Function Itens_Produto() As List(Of Fonte_Dados_Imp_Fiscal)
        Return Itens().Where(Function(I) Not I.Codigo.StartsWith("S")).ToList()
    End Function

    ''' <summary>The situations of a service (S, SF, SI, SN).</summary>
    Public Function Itens_Servico() As List(Of Fonte_Dados_Imp_Fiscal)
        Return Itens().Where(Function(I) I.Codigo.StartsWith("S")).ToList()
    End Function

    Public Overrides Function ToString() As String
        Return Codigo & " - " & Nome
    End Function

End Class
