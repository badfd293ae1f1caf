''' <summary>
''' Must match x:Class in the Selecoes XAML; renaming only one side breaks the build.
''' </summary>
Public Class UC_Rel_Produtos_Comprar_Demanda_Selecoes

End Class
