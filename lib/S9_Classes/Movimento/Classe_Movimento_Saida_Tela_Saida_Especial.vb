Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the special sale screens (the special exit and the counter layout): a sale whose settings are
''' kept under the screen given (SAIDA_ESPECIFICA unless told otherwise).
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Especial
    Inherits Classe_Movimento_Saida_Tela_Saida

    Public Sub New()
        Me.New(False, Telas_Movimento.SAIDA_ESPECIFICA)
    End Sub

    Public Sub New(Somente_Busca As Boolean, Tipo_Tela As Telas_Movimento)
        MyBase.New(Somente_Busca, Tipo_Tela)
    End Sub

End Class
