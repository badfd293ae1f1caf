Imports S9_Classe_Dados

''' <summary>The current employee's appointments of today (the appointments notice), by starting time.</summary>
Public Class Classe_Aviso_Compromissos
    Inherits Classe_Aviso_Lista(Of View_Compromissos)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Hoje = Date.Today, Amanha = Date.Today.AddDays(1)
        Return Contexto_Pesquisa.Set(Of View_Compromissos)().
            Where(Function(C) C.Ordem_Funcionario = Usuario AndAlso C.Hora_Inicial >= Hoje AndAlso C.Hora_Inicial < Amanha).
            OrderBy(Function(C) C.Hora_Inicial)
    End Function

End Class
