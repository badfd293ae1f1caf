Imports S9_Classe_Dados

''' <summary>
''' The contacts with customers/suppliers scheduled from today on and not made yet, of every employee (the pending
''' contacts notice), the nearest first.
''' </summary>
Public Class Classe_Aviso_Contatos_Pendentes
    Inherits Classe_Aviso_Lista(Of View_Contatos_Efetuados_Tipo)

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Hoje = Date.Today
        Return Contexto_Pesquisa.Set(Of View_Contatos_Efetuados_Tipo)().Where(Function(C) C.Data >= Hoje).OrderBy(Function(C) C.Data)
    End Function

End Class
