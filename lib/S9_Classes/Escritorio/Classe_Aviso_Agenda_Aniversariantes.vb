Imports S9_Classe_Dados

''' <summary>The contacts of the agenda whose birthday is today (the birthdays notice), by name.</summary>
Public Class Classe_Aviso_Agenda_Aniversariantes
    Inherits Classe_Aviso_Lista(Of Agenda)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Dia = Date.Today.Day, Mes = Date.Today.Month
        Return Contexto_Pesquisa.Set(Of Agenda)().Where(Function(A) A.Nascimento.HasValue AndAlso A.Nascimento.Value.Day = Dia AndAlso A.Nascimento.Value.Month = Mes).
            OrderBy(Function(A) A.Nome)
    End Function

End Class
