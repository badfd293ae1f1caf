Imports S9_Ambiente

Namespace Util.Log

    ''' <summary>
    ''' The activity log: each entry (Log_Geral) says who, where and when did what. Writing an
    ''' entry never stops the work it describes: a failure to write is only traced.
    ''' </summary>
    Public Module Log

        Public Sub Escrever(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As [Enum].Acao_BASICO, Optional Descricao As String = "")
            Gravar_Entrada(Modulo.ToString, Telas.ToString, Acao.ToString, Descricao)
        End Sub

        Public Sub Escrever(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Optional Acao As [Enum].Acao_INTERMEDIARIO = [Enum].Acao_INTERMEDIARIO.NENHUMA, Optional Descricao As String = "")
            Gravar_Entrada(Modulo.ToString, Telas.ToString, Acao.ToString, Descricao)
        End Sub

        Public Sub Escrever(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As [Enum].Acao, Optional Descricao As String = "")
            Gravar_Entrada(Modulo.ToString, Telas.ToString, Acao.ToString, Descricao)
        End Sub

        ''' <summary>An entry of a screen named by its title.</summary>
        Public Sub Escrever(Modulo As [Enum].Modulo, Tela As String, Acao As [Enum].Acao_INTERMEDIARIO, Msg As String)
            Gravar_Entrada(Modulo.ToString, Tela, Acao.ToString, Msg)
        End Sub

        ''' <summary>An entry given by the codes of module, screen and action.</summary>
        Public Sub Escrever(Modulo As Integer, Tela As Integer, Acao As Integer, Descricao As String)
            Gravar_Entrada(Modulo.ToString, Tela.ToString, Acao.ToString, Descricao)
        End Sub

        ''' <summary>An entry of a screen whose action is given by its code.</summary>
        Public Sub Escrever(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As Integer, Descricao As String)
            Gravar_Entrada(Modulo.ToString, Telas.ToString, Acao.ToString, Descricao)
        End Sub

        ''' <summary>An entry of a screen whose action is told in words.</summary>
        Public Sub Escrever(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As String, Descricao As String)
            Gravar_Entrada(Modulo.ToString, Telas.ToString, Acao, Descricao)
        End Sub

        ''' <summary>An entry for an error: its message and where it happened.</summary>
        Public Sub Escrever(Erro As Exception)
            If Erro Is Nothing Then Exit Sub
            Gravar_Entrada([Enum].Modulo.Sistema.ToString, Erro.Source, Erro.GetType.Name, Erro.Message & Environment.NewLine & Erro.StackTrace)
        End Sub

        Public Function EscreverAsync(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As [Enum].Acao_BASICO, Optional Descricao As String = "") As Task
            Return Task.Run(Sub() Escrever(Modulo, Telas, Acao, Descricao))
        End Function

        Public Function EscreverAsync(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As [Enum].Acao_INTERMEDIARIO, Optional Descricao As String = "") As Task
            Return Task.Run(Sub() Escrever(Modulo, Telas, Acao, Descricao))
        End Function

        ''' <summary>An entry of an action of any kind (Acao_BASICO, Acao_INTERMEDIARIO, Acao_GRAVACAO_DESTINO ...).</summary>
        Public Function EscreverAsync(Modulo As [Enum].Modulo, Telas As [Enum].Telas, Acao As Global.System.Enum, Optional Descricao As String = "") As Task
            Return Task.Run(Sub() Gravar_Entrada(Modulo.ToString, Telas.ToString, Acao.ToString, Descricao))
        End Function

        ''' <summary>An entry of a financial search screen, named by its title.</summary>
        Public Sub Escrever_Log_Busca_Financeiro(Modulo As [Enum].Modulo, Titulo_Tela As String, Acao As [Enum].Acao_BASICO, Optional Descricao As String = "")
            Gravar_Entrada(Modulo.ToString, Titulo_Tela, Acao.ToString, Descricao)
        End Sub

        Public Sub Escrever_Log_Busca_Financeiro(Modulo As [Enum].Modulo, Titulo_Tela As String, Acao As [Enum].Acao_INTERMEDIARIO, Optional Descricao As String = "")
            Gravar_Entrada(Modulo.ToString, Titulo_Tela, Acao.ToString, Descricao)
        End Sub

        ''' <summary>The entry as it is written, with the current user, branch and computer.</summary>
        Public Function Montar_Entrada(Modulo As String, Tela As String, Acao As String, Descricao As String) As Log_Geral
            Return New Log_Geral With {
                .Data_Hora = Now,
                .Ordem_Filial = Ordem_De(Ambiente.Filial_Atual.Instancia),
                .Ordem_Funcionario = Ordem_De(Ambiente.Usuario_Atual.Instancia),
                .Computador = Environment.MachineName,
                .Modulo = Modulo,
                .Tela = Tela,
                .Acao = Acao,
                .Descricao = If(Descricao, "")}
        End Function

        Private Function Ordem_De(Instancia As Object) As Integer
            If Instancia Is Nothing Then Return 0
            Return CInt(Instancia.Ordem)
        End Function

        Private Sub Gravar_Entrada(Modulo As String, Tela As String, Acao As String, Descricao As String)
            Try
                Dim Entrada = Montar_Entrada(Modulo, Tela, Acao, Descricao)
                Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Contexto.Set(Of Log_Geral)().Add(Entrada)
                    Contexto.SaveChanges()
                End Using
            Catch ex As Exception
                Trace.TraceWarning("Log não gravado ({0} / {1} / {2}): {3}", Modulo, Tela, Acao, ex.Message)
            End Try
        End Sub

    End Module

End Namespace
