Imports S9_Classe_Dados

''' <summary>
''' The next free numeric code of a register's table (operations, employees ...): the greatest code
''' used plus one; past the greatest code allowed, the lowest one free.
''' </summary>
Public Class Proximo_Codigo_Tabela

    ''' <summary>
    ''' The next free code of Campo of Tabela up to Maximo (0: no limit) among the rows that meet
    ''' Condicao (a condition of the table as the register gives it, e.g. "Entrada_Saida = 'E'";
    ''' "": every row); Por_Filial counts only those of the branch Ordem_Filial (field Campo_Filial).
    ''' 0 when every code up to Maximo is taken.
    ''' </summary>
    Public Shared Function Calcular(Contexto As S9DbContext, Tabela As String, Maximo As Long, Campo As String, Por_Filial As Boolean,
                                    Ordem_Filial As Integer, Campo_Filial As String, Condicao As String) As Long
        Dim Sql = "SELECT CAST(" & Campo & " AS VARCHAR(50)) FROM " & Tabela & " WHERE 1 = 1"
        If Not String.IsNullOrWhiteSpace(Condicao) Then Sql &= " AND (" & Condicao & ")"
        Dim Parametros As New List(Of Object)
        If Por_Filial Then
            Sql &= " AND " & Campo_Filial & " = @Filial"
            Parametros.Add(New SqlClient.SqlParameter("@Filial", Ordem_Filial))
        End If
        Return Livre(Contexto.Database.SqlQuery(Of String)(Sql, Parametros.ToArray()).ToList(), Maximo)
    End Function

    ''' <summary>
    ''' The greatest numeric code of Usados plus one; past Maximo (0: no limit), the lowest free one;
    ''' 0 when every code up to Maximo is taken.
    ''' </summary>
    Public Shared Function Livre(Usados As IEnumerable(Of String), Maximo As Long) As Long
        Dim Numeros As New HashSet(Of Long)
        For Each Texto In Usados
            Dim Valor As Long
            If Long.TryParse(If(Texto, "").Trim(), Valor) AndAlso Valor > 0 Then Numeros.Add(Valor)
        Next
        Dim Codigo As Long = If(Numeros.Count = 0, 1, Numeros.Max() + 1)
        If Maximo > 0 AndAlso Codigo > Maximo Then
            Codigo = 1
            While Numeros.Contains(Codigo)
                Codigo += 1
            End While
            If Codigo > Maximo Then Return 0
        End If
        Return Codigo
    End Function

    ''' <summary>The code as the row keeps it: padded with zeros to the width of Maximo with Preencher_Zeros.</summary>
    Public Shared Function Formatar(Codigo As Long, Maximo As Long, Preencher_Zeros As Boolean) As String
        Return If(Preencher_Zeros AndAlso Maximo > 0, Codigo.ToString().PadLeft(Maximo.ToString().Length, "0"c), Codigo.ToString())
    End Function

End Class
