Imports S9_Classe_Dados.Util.Log

''' <summary>
''' The versions of a movement's log: each time the movement is written with a change of the kind given (1 the
''' movement, 2 its stock, 3 its financial side) it gets a new version number (Movimento.Versao_Gravacao), and the
''' log tells which version of which kind the movement reached.
''' </summary>
Public Class Classe_Movimento_Log

    Private ReadOnly _Controlador_Movimento As Classe_Movimento

    Public Sub New(Controlador_Movimento As Classe_Movimento)
        _Controlador_Movimento = Controlador_Movimento
    End Sub

    ''' <summary>The name of a kind of version (1 movement, 2 stock, 3 financial).</summary>
    Public Shared Function Nome_Tipo(Tipo As Integer) As String
        Select Case Tipo
            Case 2 : Return "estoque"
            Case 3 : Return "financeiro"
            Case Else : Return "movimento"
        End Select
    End Function

    ''' <summary>The version after Versao (a version not yet numbered is 0).</summary>
    Public Shared Function Proxima_Versao(Versao As String) As Integer
        Dim Atual As Integer
        Integer.TryParse(If(Versao, "").Trim(), Atual)
        Return Atual + 1
    End Function

    ''' <summary>Gives the movement its next version (kept in the row, written with it) and logs it with its kind.</summary>
    Public Sub Criar_Nova_Versao(Tipo As Integer)
        Dim Linha = _Controlador_Movimento.Linha
        If Linha Is Nothing Then Exit Sub
        Dim Versao = Proxima_Versao(Linha.Versao_Gravacao)
        Linha.Versao_Gravacao = Versao.ToString()
        Log.Escrever([Enum].Modulo.Cadastros_Movimentacoes, _Controlador_Movimento.Entrada_Saida, [Enum].Acao_INTERMEDIARIO.NENHUMA,
                     _Controlador_Movimento.Texto_Log("Versão " & Versao & " (" & Nome_Tipo(Tipo) & ")", True, True))
    End Sub

End Class
