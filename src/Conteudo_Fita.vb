''' <summary>
''' Wraps one string, read and written through the Texto property.
''' </summary>
Class Conteudo_Fita
  Private _Texto As String
  Public Property Texto() As String
    Get
      Texto = _Texto
    End Get
    Set(ByVal value As String)
      _Texto = value
    End Set
  End Property

End Class
