Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' A notice of the notices board read as a search of one kind of row (Monta_Query_Pro of each notice), read only;
''' Item_Selecionado is the row the user picked in it.
''' </summary>
Public MustInherit Class Classe_Aviso_Lista(Of Linha_Aviso As {Class, New})
    Inherits S9Classe_Dados(Of Linha_Aviso)
    Implements IClasse_Aviso

    Private _Item_Selecionado As Object

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    Public Property Item_Selecionado As Object
        Get
            Return _Item_Selecionado
        End Get
        Set(value As Object)
            SetProperty(_Item_Selecionado, value)
        End Set
    End Property

    ''' <summary>Queries the notice again (off the screen's thread).</summary>
    Public Overridable Function Atualizar_Aviso() As Task Implements IClasse_Aviso.Atualizar_Aviso
        Return Task.Run(Sub() Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True))
    End Function

    Public ReadOnly Property Quantidade_Aviso As Integer Implements IClasse_Aviso.Quantidade_Aviso
        Get
            Return If(Lista Is Nothing, 0, Lista.Count)
        End Get
    End Property

End Class
