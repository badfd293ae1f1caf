Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Utilitarios_Dados
Imports Xunit

Public Class Vendas_Por_Cliente_Comissionado_Testes

    <Fact>
    Public Sub Comissionado_E_Procurado_No_Cadastro_De_Clientes_E_Fornecedores()
        ' The screens' search picks the commissioned person among the customers/suppliers and the sales keep that key,
        ' so a code typed in the field is looked up there too (the report by customer and its ABC curve).
        Assert.IsType(Of Detalhes_Sub_Tabela(Of Cli_For))(New Classe_Vendas_Por_Cliente_Relatorio().Detalhe_Comissionado)
    End Sub

End Class
