''' <summary>
''' A release code was refused: Nome_Campo names the field ("Código de Liberação" or "Código de Liberação Fiscal").
''' </summary>
Public Class Tela_Informar_Codigo_Liberacao_Incorreta_Exception
    Inherits Exception

    Public Property Nome_Campo As String

    Public Sub New(Nome_Campo As String, Mensagem As String)
        MyBase.New(Mensagem)
        Me.Nome_Campo = Nome_Campo
    End Sub

End Class
