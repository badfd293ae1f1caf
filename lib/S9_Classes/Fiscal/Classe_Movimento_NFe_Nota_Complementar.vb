Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados

''' <summary>
''' The complementary NF-e to send in a batch: the notes (model 55) of the movements of finality 2
''' (Classe_Movimento_NFe_Complementar.Finalidade_Complementar), of exits and of entries, within the
''' filters of the screen (issue period, customer, only the pending ones). Sending, query, DANFE and
''' e-mail go as for any NF-e (Classe_Movimento_NFe).
''' </summary>
Public Class Classe_Movimento_NFe_Nota_Complementar
    Inherits Classe_Movimento_NFe

    Public Sub New()
        MyBase.New(Tipo_Movimento.Saida)
    End Sub

    ''' <summary>Searches the complementary notes within the filters, newest first; raises Pesquisa_Concluida.</summary>
    Public Sub Executa_Pesquisa_NFe_Complementar()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Finalidade As String = Classe_Movimento_NFe_Complementar.Finalidade_Complementar
        Dim Modelo_Nota As String = Modelo
        Dim Movimentos = Contexto_Pesquisa.Set(Of Movimento)().Where(Function(M) M.Finalidade = Finalidade).Select(Function(M) M.Ordem)
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Movimento_Resumo_NFe)().Where(Function(N) N.Modelo = Modelo_Nota AndAlso Movimentos.Contains(N.Ordem_Movimento))
        Dim F = Controlador_Filtro
        If F.Data_Inicio.HasValue Then
            Dim Inicio As Date = F.Data_Inicio.Value.Date
            Consulta = Consulta.Where(Function(N) N.Data_Emissao >= Inicio)
        End If
        If F.Data_Fim.HasValue Then
            Dim Fim As Date = F.Data_Fim.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(N) N.Data_Emissao < Fim)
        End If
        Dim Cli_For As Integer = CInt(Val(If(F.Detalhe_Cli_For.Valor_Salvar, 0)))
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(N) N.Ordem_Cli_For = Cli_For)
        If F.Somente_Pendentes Then Consulta = Consulta.Where(Function(N) N.Situacao Is Nothing OrElse N.Situacao = "" OrElse N.Situacao = "E")
        Return Consulta.OrderByDescending(Function(N) N.Sequencia)
    End Function

End Class
