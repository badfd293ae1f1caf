Imports S9_Ambiente

''' <summary>
''' The settings of the purchase (entry) screen, kept as those of the sale screens under the name
''' of the entry screen.
''' </summary>
Public Class Classe_Configuracoes_Tela_Entrada
    Inherits Classe_Configuracoes_Tela_Saida

    Public Sub New()
        MyBase.New(Enumerador.Movimento.Telas.Telas_Movimento.Entrada)
    End Sub

    ''' <summary>Whether an item keeps the discount percentage typed on the item before it when the supplier has no discount of his own.</summary>
    Public Property MANTER_DESCONTO_PERC As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

    ''' <summary>Whether the screen is cleared for a new entry once the entry is effected (received or paid).</summary>
    Public Property LIMPAR_APOS_EFETIVAR As Boolean
        Get
            Return Ler(False)
        End Get
        Set(value As Boolean)
            Gravar_Campo(value)
        End Set
    End Property

End Class
