' Mirrors the news list returned by Noticias_RepositorioBase.Consultar_Noticias into a local
' Noticia table, matching rows by Codigo. Missing codes are added, local rows absent from the list
' are removed, and each change is saved at once. When anything changed, Mudou_Valor is raised with
' the whole fetched list. Inicia_Verificador runs the sync inside Task.Run, so event handlers run
' on a pool thread. Errors are printed unless Joga_Excecao asks for a rethrow.
Imports JaltaRio_Funcoes

Public Class Verificador_Noticias

    ''' <summary>
    ''' Handlers receive the full fetched list, not just the changes; the untyped parameter arrives
    ''' as Object.
    ''' </summary>
    Public Delegate Sub Mudou_ValorEventHandler(ByVal Novo_Valor)
    Public Event Mudou_Valor As Mudou_ValorEventHandler

    ''' <summary>Mirrors the feed into the local table on another thread; a change is told through Mudou_Valor.</summary>
    Public Async Sub Inicia_Verificador()
        Await Task.Run(Sub() Atualiza_Valor())
    End Sub

    Public Sub Atualiza_Valor(Optional Joga_Excecao As Boolean = False)

        Try

            Dim Rep_Noticias As New S9_Classes.Noticias_RepositorioBase

            Dim Lista_Noticias = Rep_Noticias.Consultar_Noticias

            Using Conn As New SqlClient.SqlConnection(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9)
                Using Conexao_Banco As S9_Classe_Dados.S9DbContext = S9_Classe_Dados.S9DbContext.Conectar(Conn, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)

                    Dim Teve_Mudanca = False

                    ' The local table is snapshotted once with ToList, so rows added by the first
                    ' loop are not in it and the second loop cannot remove them.
                    Dim Maior_Data = From Mov In Conexao_Banco.Set(Of S9_Classe_Dados.Noticia)().ToList Select Mov

                    For Each Noticia_Nova In Lista_Noticias

                        ' Only Codigo is compared, so stored items with the same code are never
                        ' updated. For example, feed codes 1, 2, 3 against local codes 2, 4 add 1
                        ' and 3, then remove 4.
                        If Not (From Exist In Maior_Data Select Exist.Codigo).Contains(Noticia_Nova.Codigo) Then

                            Teve_Mudanca = True

                            Conexao_Banco.Set(Of S9_Classe_Dados.Noticia)().Add(Noticia_Nova)
                            ' Saving after each add means earlier adds stay committed if a later
                            ' save fails.
                            Conexao_Banco.SaveChanges()

                        End If

                    Next

                    For Each Noticia_Velha In Maior_Data

                        If Not (From Todas In Lista_Noticias Select Todas.Codigo).Contains(Noticia_Velha.Codigo) Then

                            Teve_Mudanca = True

                            Conexao_Banco.Set(Of S9_Classe_Dados.Noticia)().Remove(Noticia_Velha)
                            Conexao_Banco.SaveChanges()

                        End If

                    Next

                    If Teve_Mudanca Then
                        RaiseEvent Mudou_Valor(Lista_Noticias)
                    End If

                End Using
            End Using

        Catch ex As Exception

            If Joga_Excecao Then
                ' The original exception is rethrown; with the default False it is only printed,
                ' which is the path Inicia_Verificador takes.
                Throw
            Else
                ISDebug.Print(ex, "Atualiza_Valor")
            End If

        End Try

    End Sub
End Class
