Imports System.Text.RegularExpressions
Imports Xunit

''' <summary>
''' The fields the register panels bind to their row (Linha.X in the XAML) are columns of its table: the customer's
''' credit, company, extra and sellers tabs, the employee's personal tab and the branch's NFC-e tab (its token).
''' </summary>
Public Class Campos_Ligados_Testes

    ''' <summary>The text of the screen file Arquivo (src/).</summary>
    Friend Shared Function Fonte(Arquivo As String) As String
        Return IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetDirectoryName(GetType(Campos_Ligados_Testes).Assembly.Location), "..", "..", "..", "..", "src", Arquivo))
    End Function

    <Fact>
    Public Sub Campos_Dos_Paineis_Sao_Colunas_Da_Tabela()
        Dim Script = Sem_Servidor.Esquema
        Dim Paineis As New Dictionary(Of String, String) From {
            {"UC_Cli_For_Credito", "Cli_For"}, {"UC_Cli_For_Cadastro_Empresarial", "Cli_For"}, {"UC_Cli_For_Adicionais", "Cli_For"},
            {"UC_Cli_For_Vendedores", "Cli_For"}, {"UC_Funcionarios_Pessoais", "Funcionarios"}, {"UC_Parametros_Filial_NFCe", "Filiais"}}

        For Each Painel In Paineis
            Dim Colunas = Regex.Match(Script, "create table \[dbo\]\.\[" & Painel.Value & "\] \((.*?)\);", RegexOptions.Singleline).Groups(1).Value
            Dim Campos = Regex.Matches(Fonte(Painel.Key & ".xaml"), "\{Binding (?:Path=)?Linha\.(\w+)").Cast(Of Match)().Select(Function(M) M.Groups(1).Value).ToList()
            Assert.True(Campos.Count >= 2, Painel.Key)
            Assert.All(Campos, Sub(Campo) Assert.Contains("[" & Campo & "]", Colunas))
        Next
    End Sub

End Class
