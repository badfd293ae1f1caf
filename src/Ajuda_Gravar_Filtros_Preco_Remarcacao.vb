''' <summary>
''' No members of its own. Behaviour comes from JaltaRioPopup and the XAML.
''' </summary>
Public Class Ajuda_Gravar_Filtros_Preco_Remarcacao


End Class
