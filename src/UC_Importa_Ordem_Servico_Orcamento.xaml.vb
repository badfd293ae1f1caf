''' <summary>
''' Declares the control's class and adds no members or behaviour here.
''' </summary>
Public Class UC_Importa_Ordem_Servico_Orcamento

End Class
