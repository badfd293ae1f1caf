''' <summary>
''' How much a search of a type detail list reads (Tela_Detalhe_Tipo_Prod): RESULTADO_ENXUTO, the first page of the
''' rows with the fields the list shows. Its value is the page read.
''' </summary>
Public NotInheritable Class CAMPOS_FILTRO

    Public Enum Especifico
        RESULTADO_ENXUTO = 1
    End Enum

End Class
