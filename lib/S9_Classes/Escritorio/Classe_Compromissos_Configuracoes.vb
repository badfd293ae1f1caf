Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The appointments settings of the user in the branch (Configuracoes_Filtros of the screen "Compromissos"): what each
''' colour of the calendar means to him (yellow, red, orange, green, blue-green and blue).
''' </summary>
Public Class Classe_Compromissos_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_Filial_Atual(), Ordem_Usuario_Atual(), "Compromissos", "", True)
    End Sub

    Private Function Texto(Campo As String) As String
        Return CStr(If(Valor_Campo(Campo, ""), ""))
    End Function

    Private Sub Alterar(Campo As String, Valor As String)
        Valor_Campo(Campo) = If(Valor, "")
        Envia_Propriedade_Alterada(Campo)
    End Sub

    Public Property Amarelo As String
        Get
            Return Texto("Amarelo")
        End Get
        Set(value As String)
            Alterar("Amarelo", value)
        End Set
    End Property

    Public Property Vermelho As String
        Get
            Return Texto("Vermelho")
        End Get
        Set(value As String)
            Alterar("Vermelho", value)
        End Set
    End Property

    Public Property Laranja As String
        Get
            Return Texto("Laranja")
        End Get
        Set(value As String)
            Alterar("Laranja", value)
        End Set
    End Property

    Public Property Verde As String
        Get
            Return Texto("Verde")
        End Get
        Set(value As String)
            Alterar("Verde", value)
        End Set
    End Property

    Public Property AzulVerde As String
        Get
            Return Texto("AzulVerde")
        End Get
        Set(value As String)
            Alterar("AzulVerde", value)
        End Set
    End Property

    Public Property Azul As String
        Get
            Return Texto("Azul")
        End Get
        Set(value As String)
            Alterar("Azul", value)
        End Set
    End Property

    ''' <summary>Drops the unsaved changes: the stored meanings come back, the new ones are cleared.</summary>
    Public Overrides Sub Cancela_Alteracoes()
        MyBase.Cancela_Alteracoes()
        For Each Campo In Lista.Cast(Of Configuracoes_Filtros)().Where(Function(C) C.Ordem = 0)
            Campo.Valor = Nothing
        Next
        For Each Cor In {"Amarelo", "Vermelho", "Laranja", "Verde", "AzulVerde", "Azul"}
            Envia_Propriedade_Alterada(Cor)
        Next
    End Sub

End Class
