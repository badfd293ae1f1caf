Imports S9_Classe_Dados

''' <summary>
''' The maintenance of a product's serial numbers (table Prod_Serv_Serie): a serial number swapped
''' for another, in the product and in the movements that moved it, or its availability turned
''' (an available one is taken out of stock, an unavailable one comes back). Each operation answers
''' with the reason it was refused (Retorno.Mensagem_Erro), empty when it was done.
''' </summary>
Public Class Classe_Movimento_Manutencao_Series

    ''' <summary>The result of an operation: Mensagem_Erro is empty when it was done.</summary>
    Public Class Retorno
        Public Property Mensagem_Erro As String = ""
    End Class

    ''' <summary>Makes an available serial number unavailable, or an unavailable one available again.</summary>
    Public Function Atualizar_Disponibilidade(Serie As Prod_Serv_Serie) As Task(Of Retorno)
        Dim Resultado As New Retorno
        If Serie Is Nothing OrElse Serie.Ordem = 0 Then
            Resultado.Mensagem_Erro = "Selecione a série."
            Return Task.FromResult(Resultado)
        End If
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Ordem = Serie.Ordem
            Dim Linha = Contexto.Set(Of Prod_Serv_Serie)().FirstOrDefault(Function(S) S.Ordem = Ordem)
            If Linha Is Nothing Then
                Resultado.Mensagem_Erro = "A série " & Serie.Serie & " não foi encontrada."
                Return Task.FromResult(Resultado)
            End If
            Linha.Disponivel = Not Linha.Disponivel
            Contexto.SaveChanges()
            Serie.Disponivel = Linha.Disponivel
        End Using
        Return Task.FromResult(Resultado)
    End Function

    ''' <summary>
    ''' Gives the serial number a new text, in the product and in the movements' items that moved it;
    ''' refused without a serial number, without the new text or when the product already has it.
    ''' </summary>
    Public Function Trocar_Serie(Serie As Prod_Serv_Serie, Serie_Nova As String) As Task(Of Retorno)
        Dim Resultado As New Retorno
        Dim Nova = If(Serie_Nova, "").Trim
        If Serie Is Nothing OrElse Serie.Ordem = 0 Then
            Resultado.Mensagem_Erro = "Selecione a série que será trocada."
        ElseIf Nova = "" Then
            Resultado.Mensagem_Erro = "Informe a nova série."
        End If
        If Resultado.Mensagem_Erro <> "" Then Return Task.FromResult(Resultado)

        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Ordem = Serie.Ordem
            Dim Linha = Contexto.Set(Of Prod_Serv_Serie)().FirstOrDefault(Function(S) S.Ordem = Ordem)
            If Linha Is Nothing Then
                Resultado.Mensagem_Erro = "A série " & Serie.Serie & " não foi encontrada."
                Return Task.FromResult(Resultado)
            End If
            Dim Ordem_Prod_Serv = Linha.Ordem_Prod_Serv
            Dim Existentes = Contexto.Set(Of Prod_Serv_Serie)().Where(Function(S) S.Ordem_Prod_Serv = Ordem_Prod_Serv AndAlso S.Ordem <> Ordem).
                                Select(Function(S) S.Serie).ToList()
            If Serie_Repetida(Existentes, Nova) Then
                Resultado.Mensagem_Erro = "O produto já possui a série " & Nova & "."
                Return Task.FromResult(Resultado)
            End If
            Linha.Serie = Nova
            For Each Movimentada In Contexto.Set(Of View_Movimento_Prod_Serv_Serie)().Where(Function(M) M.Ordem_Prod_Serv_Serie = Ordem).ToList()
                Movimentada.Serie = Nova
            Next
            Contexto.SaveChanges()
            Serie.Serie = Nova
        End Using
        Return Task.FromResult(Resultado)
    End Function

    ''' <summary>Whether the serial number is among those given (case and surrounding blanks ignored).</summary>
    Public Shared Function Serie_Repetida(Series As IEnumerable(Of String), Serie As String) As Boolean
        Dim Procurada = If(Serie, "").Trim
        Return Series.Any(Function(S) String.Equals(If(S, "").Trim, Procurada, StringComparison.OrdinalIgnoreCase))
    End Function

End Class
