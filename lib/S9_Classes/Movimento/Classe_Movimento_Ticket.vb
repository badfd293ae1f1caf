Imports S9_Classe_Dados

''' <summary>
''' The ticket of a sale's consumer note: its lines (the sale's number and date, the consumer, each item with its
''' quantity, unit price and total, and the sale's total), made again from the sale or kept as they were.
''' </summary>
Public Class Classe_Movimento_Ticket

    ''' <summary>The lines of the ticket (none until it is made).</summary>
    Public Property Linhas As New List(Of String)

    ''' <summary>
    ''' Makes the ticket of the note's sale, naming the sale's customer as its consumer when the sale names none; an
    ''' existing ticket is replaced only with Gerar_Novo.
    ''' </summary>
    Public Sub Gerar_Novo_ou_Substituir(Nota_Fiscal As Classe_Movimento_Nota_Fiscal, Controlador_Cli_For As Classe_Cli_For_Movimento, Gerar_Novo As Boolean)
        If Not Gerar_Novo AndAlso Linhas.Count > 0 Then Exit Sub
        Dim Movimento = Nota_Fiscal.Controlador_Movimento
        If Movimento.Linha Is Nothing Then Exit Sub
        If Controlador_Cli_For IsNot Nothing Then Nota_Fiscal.Identificar_Consumidor(CType(Controlador_Cli_For.Linha, Cli_For))
        Linhas = Montar_Linhas(Movimento.Linha, Movimento.Controlador_Itens.Lista_Sem_Excluidos)
    End Sub

    ''' <summary>The lines of the ticket of a sale and its items.</summary>
    Public Shared Function Montar_Linhas(Movimento As Movimento, Itens As IEnumerable(Of Movimento_Item)) As List(Of String)
        Dim Linhas As New List(Of String) From {"Venda Seq.: " & Movimento.Sequencia & "  " & Movimento.Data?.ToString("dd/MM/yyyy")}
        If Not String.IsNullOrWhiteSpace(Movimento.NFCE_Cupom_Documento_Cliente) Then
            Linhas.Add("Consumidor: " & Movimento.NFCE_Cupom_Nome_Cliente & " " & Movimento.NFCE_Cupom_Documento_Cliente)
        End If
        For Each Item In Itens
            Linhas.Add(Item.Codigo & "  " & Item.Quantidade.ToString("0.###") & " x " & Item.Preco_Unitario.ToString("N2") & " = " & Item.Preco_Total_Com_Desconto.ToString("N2"))
        Next
        Linhas.Add("Total: " & Movimento.Preco_Final_Somado.ToString("N2"))
        Return Linhas
    End Function

End Class
