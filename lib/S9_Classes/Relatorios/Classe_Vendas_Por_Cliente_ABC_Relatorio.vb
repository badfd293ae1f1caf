Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' ABC curve of the customers by sales value in a period: from the largest customer down, those
''' within Percentual_A of the total are class A, the next within Percentual_B are class B, the rest
''' class C. The filters are those of the report of sales by customer.
''' </summary>
Public Class Classe_Vendas_Por_Cliente_ABC_Relatorio
    Inherits Classe_Vendas_Por_Cliente_Relatorio

    Private _Percentual_A As Decimal = 80
    Private _Percentual_B As Decimal = 15

    Public Property Percentual_A As Decimal
        Get
            Return _Percentual_A
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_A, value)
        End Set
    End Property

    Public Property Percentual_B As Decimal
        Get
            Return _Percentual_B
        End Get
        Set(value As Decimal)
            SetProperty(_Percentual_B, value)
        End Set
    End Property

    ''' <summary>The customer filter (Detalhe_Cliente), under the name the ABC screen gives it.</summary>
    Public ReadOnly Property Detalhe_Cli_For As S9_Utilitarios_Dados.Detalhes_Sub_Tabela(Of S9_Classe_Dados.Cli_For)
        Get
            Return Detalhe_Cliente
        End Get
    End Property

    Protected Overrides Sub Validar()
        MyBase.Validar()
        If Percentual_A <= 0 Then Throw New Campo_Obrigatorio_Branco("Percentual para produtos A")
        If Percentual_B <= 0 Then Throw New Campo_Obrigatorio_Branco("Percentual para produtos B")
        If Percentual_A + Percentual_B >= 100 Then
            Throw New Campo_Incorreto("Percentual para produtos B", "A soma dos percentuais A e B deve ser menor que 100%.")
        End If
    End Sub

    ''' <summary>Gives each line (largest first, with its summed share) its class A, B or C.</summary>
    Public Sub Classificar(Linhas As IEnumerable(Of Linha_Vendas_Cliente))
        Dim Anterior As Decimal = 0
        For Each Linha In Linhas
            ' A line is in the class where its share begins, so the customer that crosses a limit stays in it.
            Linha.Curva = If(Anterior < Percentual_A, "A", If(Anterior < Percentual_A + Percentual_B, "B", "C"))
            Anterior = Linha.Percentual_Acumulado
        Next
    End Sub

    ''' <summary>Reads and classifies the customers, then opens the curve when the search succeeds.</summary>
    Public Sub Pesquisar()
        Dim Concluiu = False
        Dim Marcar As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventHandler = Sub(s, e) Concluiu = e.Exception Is Nothing
        AddHandler Pesquisa_Concluida, Marcar
        Try
            Pesquisa_Vendas_Cliente()
        Finally
            RemoveHandler Pesquisa_Concluida, Marcar
        End Try
        If Not Concluiu Then Exit Sub
        Classificar(Linhas)
        Dim Layout = Novo_Modelo("Curva ABC de Clientes")
        Layout.Campo_Grupo = "Curva"
        Layout.Titulo_Grupo = "Curva "
        Layout.Coluna("Codigo", "Código").Coluna("Nome", "Cliente").Coluna("Quantidade", "Vendas", "N0", True).
            Coluna("Total", "Total", "N2", True).Coluna("Percentual", "%", "N2", True).Coluna("Percentual_Acumulado", "% Acumulado", "N2")
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
