''' <summary>
''' The permissions of the current employee on the purchase (entry) screen.
''' </summary>
Public Class Classe_movimento_Entrada_Permissoes_Func
    Inherits Classe_Movimento_Saidas_Permissoes_Func

    Public Sub New()
        MyBase.New("Entradas")
    End Sub

    Public Function ENTRADAS_PERMITE_NFE_CARTA_CORRECAO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function ENTRADAS_PERMITE_CONFIG_IMPORTACAO_XML(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function ENTRADAS_PERMITE_ENVIAR_NFE(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function ENTRADAS_PERMITE_IMPORTAR_SAIDA_NA_DEVOLUCAO(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function ENTRADAS_PERMITE_IMPORTAR_XML(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

    Public Function ENTRADAS_USAR_F11(Optional Mensagem As String = Nothing) As Boolean
        Return Permitido(Mensagem IsNot Nothing, Mensagem)
    End Function

End Class
