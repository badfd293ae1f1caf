''' <summary>
''' Layout of the customer loyalty points report (Tela_Rel_Pontos_Cliente): the points entries of the period, grouped by
''' customer with the sum of each customer's points, each customer on a page of his own when Quebrar_Pagina.
''' </summary>
Public Class Relatorio_Fidelidade_Pontos_Cliente
    Inherits Modelo_Relatorio

    Public Sub New(Quebrar_Pagina As Boolean)
        MyBase.New("Pontos de Fidelidade por Cliente")
        Me.Quebrar_Pagina = Quebrar_Pagina
        Campo_Grupo = "Cliente"
        Titulo_Grupo = "Cliente: "
        Coluna("Data", "Data", "dd/MM/yyyy").Coluna("Descricao", "Descrição").Coluna("Pontos", "Pontos", "N3", True)
    End Sub

    Public ReadOnly Property Empresa As New Campo_Relatorio
    Public ReadOnly Property L_Filial As New Campo_Relatorio("Filial")
    Public ReadOnly Property Data_Inicial As New Campo_Relatorio("Período de", "dd/MM/yyyy")
    Public ReadOnly Property Data_Final As New Campo_Relatorio("Até", "dd/MM/yyyy")
    Public ReadOnly Property Data As New Campo_Relatorio("Emissão", "dd/MM/yyyy")
    Public ReadOnly Property Hora As New Campo_Relatorio("Hora", "HH:mm")

End Class
