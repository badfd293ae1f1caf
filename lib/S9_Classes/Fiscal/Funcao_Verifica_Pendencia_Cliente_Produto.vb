Imports S9_Classe_Dados

''' <summary>
''' Whether the customer and the products of a movement may go into a financial step (Nota: its note): the customer
''' must not be blocked, nor any product blocked for sale or for movements; otherwise the user is told which and the
''' step stops.
''' </summary>
Public Class Funcao_Verifica_Pendencia_Cliente_Produto

    Public Enum Enum_Tipo_Financeiro
        Nota
    End Enum

    ''' <summary>
    ''' True when nothing is blocked. Cli_For and Itens: those checked (Nothing: the movement's customer and items);
    ''' Retorno_Foco: where the focus goes back after the warning.
    ''' </summary>
    Public Shared Function Identifica_ProdutoBLOQ_NOTA(Tipo As Enum_Tipo_Financeiro, Cli_For As Cli_For, Controlador_Movimento As Classe_Movimento,
                                                      Itens As IEnumerable(Of Movimento_Item), Retorno_Foco As Object) As Boolean
        Dim Cliente As Cli_For = If(Cli_For, Controlador_Movimento.Controlador_Cli_For.Linha)
        Dim Ordens = If(Itens, Controlador_Movimento.Controlador_Itens.Lista_Sem_Excluidos).
            Select(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()).Distinct().ToList()
        Dim Bloqueados As List(Of String)
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
            Bloqueados = Contexto.Set(Of Prod_Serv)().AsNoTracking().
                Where(Function(P) Ordens.Contains(P.Ordem) AndAlso (P.Bloqueado_Venda OrElse P.Bloqueado_Movimento)).
                Select(Function(P) P.Codigo).ToList()
        End Using
        Dim Motivos As New List(Of String)
        If Cliente IsNot Nothing AndAlso Cliente.Bloqueado Then Motivos.Add("O cliente " & Cliente.Nome & " está bloqueado.")
        If Bloqueados.Count > 0 Then Motivos.Add("Produtos bloqueados: " & String.Join(", ", Bloqueados) & ".")
        If Motivos.Count = 0 Then Return True
        S9_Funcoes.Dialogo_Modal.Mostrar("Atenção", String.Join(vbCrLf, Motivos) & vbCrLf & "A " & Tipo.ToString().ToLower() & " não pode ser emitida.", Retorno_Foco)
        Return False
    End Function

End Class
