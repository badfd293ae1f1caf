''' <summary>
''' Empty code-behind class that adds no behavior to the control.
''' </summary>
Public Class UC_Saidas_Configuracoes_Recebimento_Parcelamento


End Class
