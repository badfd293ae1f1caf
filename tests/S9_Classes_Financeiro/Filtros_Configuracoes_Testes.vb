Imports JaltaRio_Funcoes
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Filtros_Configuracoes_Testes

    <Fact>
    Public Sub Campo_Escolhido_Que_A_Tela_Remove_Da_Lugar_A_Um_Campo_Livre()
        Dim Filtros As New Classe_Financeiro_Contas_Filtros_Configuracoes_v2("Teste")
        Filtros.Campo1 = Itens_Filtro_Pesquisa.Vendedor
        Filtros.Campo2 = Itens_Filtro_Pesquisa.Banco
        Filtros.Campo3 = Itens_Filtro_Pesquisa.Cliente_Fornecedor
        Filtros.Campos_Remover.Add(Itens_Filtro_Pesquisa.Vendedor)
        Filtros.Campos_Remover.Add(Itens_Filtro_Pesquisa.Caixa)

        Filtros.Atualiza_Filtro_Pesquisa()

        Assert.Equal(Itens_Filtro_Pesquisa.Conta_Bancaria, Filtros.Campo1)
        Assert.Equal(Itens_Filtro_Pesquisa.Banco, Filtros.Campo2)
        Assert.Equal(Itens_Filtro_Pesquisa.Cliente_Fornecedor, Filtros.Campo3)
        Assert.DoesNotContain(Filtros.Campos, Function(C) C.Codigo = Itens_Filtro_Pesquisa.Vendedor)
    End Sub

    ''' <summary>
    ''' The settings screen lists the groups of account kinds by the member its DisplayMemberPath names and gives the one
    ''' chosen by its SelectedValuePath: Cheques chosen is written, and read back it is that entry's value again and the
    ''' code the receivables search compares.
    ''' </summary>
    <Fact>
    Public Sub Tipo_De_Conta_Escolhido_E_Gravado_E_Lido_De_Volta()
        Dim X As XNamespace = "http://schemas.microsoft.com/winfx/2006/xaml"
        Dim Combo = XElement.Parse(Campos_Ligados_Testes.Fonte("Tela_Financeiro_Contas_Busca_Configuracoesv2.xaml")).Descendants().Single(Function(E) CStr(E.Attribute(X + "Name")) = "Opcoes_Tipos_De_Conta")
        Dim Valor = Function(Item As Object, Caminho As String) Item.GetType().GetProperty(Caminho)?.GetValue(Item)
        Dim Cheques As Object = Nothing
        Dim Gravacao = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Filtros As New Classe_Financeiro_Contas_Filtros_Configuracoes_v2("Receber")
                Cheques = Filtros.Opcoes_Tipos_De_Conta.Cast(Of Object)().Single(Function(I) CStr(Valor(I, CStr(Combo.Attribute("DisplayMemberPath")))) = "Cheques")
                Filtros.Codigo_Tipo_De_Conta = Valor(Cheques, CStr(Combo.Attribute("SelectedValuePath")))
                Filtros.Salvar_Configuracoes()
            End Sub)
        Dim Linha = Gravacao.Valores.Where(Function(V) V.ContainsKey("Campo")).Single(Function(V) CStr(V("Campo")) = "TIPOS_DE_CONTA")

        Dim Lido As Object = Nothing
        Consultas_Traduzidas_Testes.Servidor(Sub() Lido = New Classe_Financeiro_Contas_Filtros_Configuracoes_v2("Receber").Codigo_Tipo_De_Conta,
            New Dictionary(Of String, IEnumerable) From {{"Configuracoes_Filtros", {New Configuracoes_Filtros With {
                .Filial = 3, .Usuario = 2, .Tela = "BUSCA_FINANCEIRO_RECEBER", .Campo = "TIPOS_DE_CONTA", .Valor = CStr(Linha("Valor"))}}}})
        Assert.Equal(Valor(Cheques, CStr(Combo.Attribute("SelectedValuePath"))), Lido)
        Assert.Equal(Ex_Enumeradores.Ler_Codigo(Tipos_De_Conta_Grupo.Cheques), Lido)
    End Sub

End Class
