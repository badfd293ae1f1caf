Imports System.Data.Entity
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The active employees whose birthday falls within the next week, today included (the employees' birthdays notice).
''' </summary>
Public Class Classe_Aviso_Funcionarios_Aniversariantes
    Inherits Classe_Aviso_Lista(Of Funcionarios)

    ''' <summary>An employee of the notice with the date of his next birthday.</summary>
    Public Class Aniversariante
        Public Property Ordem As Integer
        Public Property Codigo As String
        Public Property Nome As String
        Public Property Nascimento As Date?
        Public Property Proximo_Aniversario As Date
        Public ReadOnly Property Dias_Para_Aniversario As Integer
            Get
                Return CInt((Proximo_Aniversario - Date.Today).TotalDays)
            End Get
        End Property
    End Class

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Return Contexto_Pesquisa.Set(Of Funcionarios)().Where(Function(F) Not F.Inativo AndAlso F.Nascimento.HasValue)
    End Function

    ''' <summary>The next birthday after Nascimento, from Hoje on (29 February falls on 1 March in other years).</summary>
    Public Shared Function Proximo_Aniversario(Nascimento As Date, Hoje As Date) As Date
        Dim Data = Aniversario_No_Ano(Nascimento, Hoje.Year)
        If Data < Hoje Then Data = Aniversario_No_Ano(Nascimento, Hoje.Year + 1)
        Return Data
    End Function

    Private Shared Function Aniversario_No_Ano(Nascimento As Date, Ano As Integer) As Date
        If Nascimento.Month = 2 AndAlso Nascimento.Day = 29 AndAlso Not Date.IsLeapYear(Ano) Then Return New Date(Ano, 3, 1)
        Return New Date(Ano, Nascimento.Month, Nascimento.Day)
    End Function

    ''' <summary>
    ''' The employees (Nome containing Filtro, when given) with a birthday in the next seven days, in the order given
    ''' (a field of Aniversariante; by the nearest birthday when none).
    ''' </summary>
    Public Function Pesquisar_Funcionario(Optional Filtro As String = "", Optional Ordem As List(Of OrderBy) = Nothing) As Task(Of IList)
        Return Task.Run(Function()
                            Dim Hoje = Date.Today
                            Dim Lidos As List(Of Funcionarios)
                            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                                Dim Consulta = DirectCast(Monta_Query_Pro(Contexto), IQueryable(Of Funcionarios))
                                If Not String.IsNullOrEmpty(Filtro) Then Consulta = Consulta.Where(Function(F) F.Nome.Contains(Filtro))
                                Lidos = Consulta.AsNoTracking().ToList()
                            End Using
                            Dim Itens = Lidos.Select(Function(F) New Aniversariante With {.Ordem = F.Ordem, .Codigo = F.Codigo, .Nome = F.Nome, .Nascimento = F.Nascimento,
                                                                                            .Proximo_Aniversario = Proximo_Aniversario(F.Nascimento.Value, Hoje)}).
                                              Where(Function(A) A.Dias_Para_Aniversario <= 7).OrderBy(Function(A) A.Proximo_Aniversario).AsQueryable()
                            Return CType(OrderBy.Aplicar(Itens, Ordem).ToList(), IList)
                        End Function)
    End Function

    Public Overrides Function Atualizar_Aviso() As Task
        Return Pesquisar_Funcionario().ContinueWith(Sub(T) Inicia_Lista_Nao_Editavel(Of Aniversariante)(T.Result.Cast(Of Aniversariante)()), TaskContinuationOptions.OnlyOnRanToCompletion)
    End Function

End Class
