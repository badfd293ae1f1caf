''' <summary>
''' Must match x:Class in the Geral XAML; named controls like Text_Filial1 come from the generated
''' part.
''' </summary>
Public Class UC_Rel_Produtos_Comprar_Demanda_Geral

End Class
