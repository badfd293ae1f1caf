' Grade search screen for one product, filling the generic detail screen with Prod_Serv_Grade rows
' loaded by its controller and shown under code, color, size and quantity columns.
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRioControls
Imports System.Windows

Public Class Tela_Detalhe_Tipo_Prod_Grade
    Inherits Tela_Detalhe_Tipo_Prod(Of Prod_Serv_Grade, Classe_Movimento_Prod_Serv_Grade)

    Public Overrides ReadOnly Property Texto_Cabecalho As String
        Get
            Return "Grades - Busca"
        End Get
    End Property

    Public Sub New(Prod_Serv As View_Prod_Serv_Resumido_Saida)
        MyBase.New(Prod_Serv)

    End Sub

    ''' <summary>The grade read is the product's.</summary>
    Protected Overrides Sub Pesquisar()
        ' Runs from the base constructor, so Prod_Serv must not be Nothing; Ordem is set on the
        ' controller before the base search call.
        Controlador.Ordem_Prod_Serv = Prod_Serv.Ordem
        MyBase.Pesquisar()
    End Sub

    Protected Overrides Sub Criar_Colunas_Data_Grid()
        ' Each column binds by property name on the row objects.
        Me.DataGrid_Dados.Columns.Add(New JaltaRioDataGridColuna_Texto With {.Header = "Código", .Binding = New Data.Binding("Codigo")})
        Me.DataGrid_Dados.Columns.Add(New JaltaRioDataGridColuna_Texto With {.Header = "Cor", .Binding = New Data.Binding("Nome_Cor")})
        Me.DataGrid_Dados.Columns.Add(New JaltaRioDataGridColuna_Texto With {.Header = "Tamanho", .Binding = New Data.Binding("Nome_Tamanho")})
        Me.DataGrid_Dados.Columns.Add(New JaltaRioDataGridColuna_Numerica With {.Header = "Qtde.", .Binding = New Data.Binding("Estoque")})
    End Sub
End Class
