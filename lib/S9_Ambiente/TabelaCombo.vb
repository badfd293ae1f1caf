Imports System.Data.SqlClient
Imports System.Windows.Markup

''' <summary>
''' The entries of a combo of a register's rows, given in markup ({Ambiente:TabelaCombo Ordem_Tabela=Tabela_Precos,
''' Padrao_Visivel=Operacoes}): each row of the register named by Ordem_Tabela (code and name, by name), read from the
''' main database, after an entry 0 "Padrão" of the register named by Padrao_Visivel when given (e.g. the operation's
''' own price table). Without the database only the default entry stands.
''' </summary>
<MarkupExtensionReturnType(GetType(List(Of Item_Lista)))>
Public Class TabelaCombo
    Inherits MarkupExtension

    ''' <summary>The register listed: Tabela_Precos (the price tables).</summary>
    Public Property Ordem_Tabela As String = ""

    ''' <summary>Whose default the entry 0 is: Operacoes (the operation's), or none.</summary>
    Public Property Padrao_Visivel As String = ""

    ''' <summary>The table of each register listed.</summary>
    Private Shared ReadOnly Tabelas As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"Tabela_Precos", "Tabelas_Preco"}}

    ''' <summary>The text of the default entry of each owner.</summary>
    Private Shared ReadOnly Padroes As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {{"Operacoes", "Padrão da operação"}}

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Dim Lista As New List(Of Item_Lista)
        If Not String.IsNullOrEmpty(Padrao_Visivel) Then
            Dim Texto As String = Nothing
            Lista.Add(New Item_Lista(0, If(Padroes.TryGetValue(Padrao_Visivel, Texto), Texto, "Padrão")))
        End If
        Dim Tabela As String = Nothing
        If Not Tabelas.TryGetValue(If(Ordem_Tabela, ""), Tabela) OrElse String.IsNullOrEmpty(Ambiente.Banco_Dados.Conexao_Shop9) Then Return Lista
        Try
            Using Conexao As New SqlConnection(Ambiente.Banco_Dados.Conexao_Shop9)
                Conexao.Open()
                Using Comando As New SqlCommand("SELECT Ordem, Nome FROM " & Tabela & " ORDER BY Nome", Conexao)
                    Using Leitor = Comando.ExecuteReader()
                        While Leitor.Read()
                            Lista.Add(New Item_Lista(Convert.ToInt32(Leitor(0)), Convert.ToString(Leitor(1))))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As SqlException
            Trace.WriteLine("TabelaCombo: " & ex.Message)
        End Try
        Return Lista
    End Function

End Class
