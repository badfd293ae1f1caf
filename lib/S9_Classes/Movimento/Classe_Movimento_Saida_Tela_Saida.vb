Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the sale screens (exit movements). Somente_Busca makes a controller used only
''' to search and read movements (to copy or import their items), not to enter one.
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Saida)

    Private ReadOnly _Somente_Busca As Boolean

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(Somente_Busca As Boolean, Optional Tipo_Tela As Telas_Movimento = Telas_Movimento.Saida)
        MyBase.New(Tipo_Tela, New Classe_Movimento_Item_Saida_Tela_Saida)
        _Somente_Busca = Somente_Busca
    End Sub

    ''' <summary>True for a controller used only to search movements.</summary>
    Public ReadOnly Property Somente_Busca As Boolean
        Get
            Return _Somente_Busca
        End Get
    End Property

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

End Class
