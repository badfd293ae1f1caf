''' <summary>
''' What the screens' markup shares: the options the user turns on and off in the screens (Telas), the sizes of
''' their parts the user drags (Tamanhos_Componentes) and the command that hides or shows the product description
''' of the element a context menu was opened on (AlternarHeight).
''' </summary>
Public Class Utilidades

    Public Shared ReadOnly Property Telas As New Opcoes_Telas

    Public Shared ReadOnly Property Tamanhos_Componentes As New Tamanhos_Componentes_Telas

    Public Shared ReadOnly Property AlternarHeight As New Comando_Alternar_Altura(Telas)

End Class
