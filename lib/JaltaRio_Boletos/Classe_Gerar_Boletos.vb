Imports System.Collections.ObjectModel

''' <summary>
''' Builds a list of slips of the chosen bank: Boleto is the slip being filled; Adicionar_Boleto puts
''' it in Lista_Boletos (the data the slip and booklet layouts print) and starts a new blank one of the
''' same bank.
''' </summary>
Public Class Classe_Gerar_Boletos

    Public Property Boleto As New Boleto
    Public Property Lista_Boletos As New ObservableCollection(Of Boleto)

    Private _Banco_Selecionado As Bancos
    Public Property Banco_Selecionado As Bancos
        Get
            Return _Banco_Selecionado
        End Get
        Set(value As Bancos)
            _Banco_Selecionado = value
            Boleto.Banco = value
        End Set
    End Property

    Public Sub Adicionar_Boleto()
        Lista_Boletos.Add(Boleto)
        Boleto = New Boleto With {.Banco = Banco_Selecionado}
    End Sub

End Class
