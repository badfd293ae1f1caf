''' <summary>
''' One return of a simple exchange: the entry movement (a customer return) of the items the
''' customer gives back with the same referenced document, written with the sale of the exchange.
''' </summary>
Public Class Classe_Entrada_Tela_Troca_Simplificada
    Inherits Classe_Movimento_Entrada_Tela_Entrada

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>A return working on the database of the connection given (the sale's), with a new movement started.</summary>
    Public Sub New(Conexao As String)
        MyBase.New()
        If Not String.IsNullOrEmpty(Conexao) Then Trocar_Conexao_Controladores(Conexao)
        Nova_Linha()
    End Sub

    ''' <summary>The return was confirmed with the sale (it is not offered again as a pending one).</summary>
    Public Property Confirmado As Boolean

    ''' <summary>Writes, with the return, the fiscal document its items were filed under in the exchange (its referenced document).</summary>
    Protected Overrides Sub Gravar_Documentos_Fiscais()
        MyBase.Gravar_Documentos_Fiscais()
        Controlador_Documentos_Fiscais_Referenciados.Gravar_Documento_Digitado(Linha.Ordem)
    End Sub

    Public Overrides Function Entrada_Geraada_Atraves_Troca_Simplificada() As Boolean
        Return True
    End Function

End Class
