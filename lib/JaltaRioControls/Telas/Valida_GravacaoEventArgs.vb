''' <summary>
''' Passed to the handlers of Valida_Gravacao before a record is saved (or deleted/locked). A handler that finds
''' an error sets Ocorreu_Erro (and optionally Objeto_Foco, the control to focus); setting Valida_Gravacao to False
''' or Cancelar to True stops the operation as well.
''' </summary>
Public Class Valida_GravacaoEventArgs
    Inherits RoutedEventArgs

    Public Enum enumTipoOperacao
        Gravar
        Excluir
        Lock_Item
    End Enum

    Public Property Ocorreu_Erro As Boolean = False
    Public Property Objeto_Foco As Object
    Public Property Cancelar_Animacoes As Boolean = False
    Public Property Valida_Gravacao As Boolean = True
    Public Property Cancelar As Boolean = False
    Public Property Identificador As String = ""
    Public Property Operacao As enumTipoOperacao = enumTipoOperacao.Gravar

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(Evento As RoutedEvent, Origem As Object, Optional Operacao As enumTipoOperacao = enumTipoOperacao.Gravar, Optional Identificador As String = "")
        MyBase.New(Evento, Origem)
        Me.Operacao = Operacao
        Me.Identificador = Identificador
    End Sub


End Class
