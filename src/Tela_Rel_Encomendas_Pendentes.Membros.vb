Partial Public Class Tela_Rel_Encomendas_Pendentes

    ''' <summary>Whether the search of the report is still running; cleared when the report opens.</summary>
    Private Pesquisando As Boolean

End Class
