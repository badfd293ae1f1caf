''' <summary>
''' The serial number screen's data was refused: Nome_Campo names the field to correct ("Série 1", "Série 2",
''' "Série 3", "Nome da Empresa" or "Número de Série" for the number as a whole).
''' </summary>
Public Class Tela_Informar_Serie_Incorreta_Exception
    Inherits Exception

    Public Property Nome_Campo As String

    Public Sub New(Nome_Campo As String, Mensagem As String)
        MyBase.New(Mensagem)
        Me.Nome_Campo = Nome_Campo
    End Sub

End Class
