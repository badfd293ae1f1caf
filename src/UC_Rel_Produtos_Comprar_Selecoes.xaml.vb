Imports JaltaRioControls.uUtilidades
''' <summary>
''' No logic here; the filter fields are declared only in the XAML.
''' </summary>
Public Class UC_Rel_Produtos_Comprar_Selecoes

    ''' <summary>
    ''' UserControl com os campos das Seleções.
    ''' </summary>

End Class
