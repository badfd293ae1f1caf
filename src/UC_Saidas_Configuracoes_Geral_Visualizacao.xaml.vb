''' <summary>
''' Namespace and name must match the XAML x:Class; all logic is in markup.
''' </summary>
Public Class UC_Saidas_Configuracoes_Geral_Visualizacao

End Class
