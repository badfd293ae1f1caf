''' <summary>
''' The items of a movement whose items are of type Tipo_Linha (sale, purchase, service order ...).
''' </summary>
Public Class Classe_Movimento_Item(Of Tipo_Linha As Movimento_Item)
    Inherits Classe_Movimento_Item

    Public Overrides Function Instanciar_Linha() As Movimento_Item
        Return DirectCast(Activator.CreateInstance(GetType(Tipo_Linha)), Tipo_Linha)
    End Function

    Public Shadows Property Linha As Tipo_Linha
        Get
            Return DirectCast(MyBase.Linha, Tipo_Linha)
        End Get
        Set(value As Tipo_Linha)
            MyBase.Linha = value
        End Set
    End Property

    ''' <summary>Every item of the list, typed.</summary>
    Public ReadOnly Property Lista_Tipo As List(Of Tipo_Linha)
        Get
            Return Lista.Cast(Of Tipo_Linha).ToList
        End Get
    End Property

    Public Shadows ReadOnly Property Lista_Sem_Excluidos_Tipo As List(Of Tipo_Linha)
        Get
            Return Lista_Sem_Excluidos.Cast(Of Tipo_Linha).ToList
        End Get
    End Property

    Public Shadows ReadOnly Property Lista_Produtos_Sem_Excluidos_Tipo As List(Of Tipo_Linha)
        Get
            Return Lista_Produtos_Sem_Excluidos.Cast(Of Tipo_Linha).ToList
        End Get
    End Property

    Public ReadOnly Property Lista_Servicos_Sem_Excluidos_Tipo As List(Of Tipo_Linha)
        Get
            Return Lista_Servicos_Sem_Excluidos.Cast(Of Tipo_Linha).ToList
        End Get
    End Property

End Class
