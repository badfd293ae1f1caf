Imports S9_Classe_Dados

''' <summary>
''' A connection to the database the program works on (Ambiente.Banco_Dados; the offline one while it works
''' offline), open from its creation until it is disposed: the searches that take it read through its context.
''' </summary>
Public Class Conexao
    Implements IDisposable

    Private _Contexto As S9DbContext

    Public Sub New()
        _Contexto = Util.ContextoFactory.Conectar()
    End Sub

    Public ReadOnly Property Contexto As S9DbContext
        Get
            Return _Contexto
        End Get
    End Property

    Public Sub Dispose() Implements IDisposable.Dispose
        If _Contexto IsNot Nothing Then _Contexto.Dispose()
        _Contexto = Nothing
    End Sub

End Class
