Imports JaltaRio_Classe_Dados

''' <summary>
''' The page of a price list: the papers it may be printed on (the A4 page of the printed reports, standing or lying,
''' less its margins), the one chosen and the space between the columns (cm).
''' </summary>
Public Class Campos_Impressao_Preco
    Inherits BindableBase

    Public ReadOnly Property Formatos_Disponiveis As New List(Of Formato_Papel_Preco) From {
        New Formato_Papel_Preco With {.Tamanho_Nome = "A4 Retrato", .Largura = 18.9D},
        New Formato_Papel_Preco With {.Tamanho_Nome = "A4 Paisagem", .Largura = 27.6D, .Paisagem = True}}

    Private _Formato_Selecionado As Formato_Papel_Preco
    Public Property Formato_Selecionado As Formato_Papel_Preco
        Get
            Return _Formato_Selecionado
        End Get
        Set(value As Formato_Papel_Preco)
            SetProperty(_Formato_Selecionado, value)
        End Set
    End Property

    Private _Espaco_Entre_Linhas As Decimal
    Public Property Espaco_Entre_Linhas As Decimal
        Get
            Return _Espaco_Entre_Linhas
        End Get
        Set(value As Decimal)
            SetProperty(_Espaco_Entre_Linhas, value)
        End Set
    End Property

    ''' <summary>The paper of that name (the first one when there is none).</summary>
    Public Function Formato(Nome As String) As Formato_Papel_Preco
        Return If(Formatos_Disponiveis.FirstOrDefault(Function(F) F.Tamanho_Nome = Nome), Formatos_Disponiveis(0))
    End Function
End Class
