''' <summary>
''' Code-behind for a XAML user control whose constructor only builds the markup-defined interface.
''' </summary>
Public Class UC_ProdServ_Filtro_Selecao

#Region "-----LOAD-----"

    ''' <summary>
    ''' InitializeComponent must run before any XAML-named element is accessed.
    ''' </summary>
    Sub New()
        InitializeComponent()
    End Sub
#End Region

End Class
