Imports S9_Ambiente
Imports S9_Classe_Dados
Imports Xunit

Public Class Ambiente_Consultas_Testes

    ''' <summary>
    ''' The screens filter by the current branch inside Entity Framework queries with
    ''' CType(Ambiente.Filial_Atual.Instancia, Filiais).Ordem: the query takes the branch read as a parameter.
    ''' </summary>
    <Fact>
    Public Sub Filial_Atual_Lida_Na_Consulta_Vira_Parametro()
        Versao_Fixa.Registrar()
        Dim Filial_Anterior = Ambiente.Filial_Atual.Instancia
        Try
            Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3}
            Using Contexto As New S9DbContext(Sem_Servidor.Conexao)
                Dim Consulta = Contexto.Set(Of Caixas)().Where(Function(C) C.Ordem_Filial = CType(Ambiente.Filial_Atual.Instancia, S9_Classe_Dados.Filiais).Ordem)
                Assert.Contains("@p__linq__0", Consulta.ToString())
            End Using
        Finally
            Ambiente.Filial_Atual.Instancia = Filial_Anterior
        End Try
    End Sub

End Class
