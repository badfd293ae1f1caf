''' <summary>
''' Os anos para escolha nos relatórios comparativos: do ano corrente aos dez anteriores, o mais recente primeiro.
''' </summary>
Public Class Lista_Anos
    Inherits List(Of Integer)

    Public Sub New()
        For Ano = Date.Today.Year To Date.Today.Year - 10 Step -1
            Add(Ano)
        Next
    End Sub

End Class
