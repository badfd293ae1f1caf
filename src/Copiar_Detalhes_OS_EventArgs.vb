''' <summary>
''' Copia os detalhes de uma OS para outra OS
''' </summary>
Public Class Copiar_Detalhes_OS_EventArgs
    ''' <summary>
    ''' OS de onde os detalhes serão pegos
    ''' </summary>
    Public Property OS_Selecionada As S9_Classe_Dados.Movimento_Ordem_Servico
End Class
