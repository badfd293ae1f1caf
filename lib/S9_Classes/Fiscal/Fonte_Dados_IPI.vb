''' <summary>
''' The tax situations (CST) of the IPI: 00 to 05 and 49 on entries, 50 to 55 and 99 on exits. The taxed ones (00, 50)
''' must be calculated; the other ones (49, 99) may be; the rest have no tax.
''' </summary>
Public Class Fonte_Dados_IPI
    Implements IFonte_Dados_Basica(Of Fonte_Dados_IPI)

    Public Property CST As String = ""
    Public Property Nome As String = ""
    Public Property Configuracao As New Configuracoes_Tela_IPI

    Public ReadOnly Property Descricao As String
        Get
            Return CST & " - " & Nome
        End Get
    End Property

    Public Function Itens() As IEnumerable(Of Fonte_Dados_IPI) Implements IFonte_Dados_Basica(Of Fonte_Dados_IPI).Itens
        Dim Tabela = {{"00", "Entrada com recuperação de crédito"}, {"01", "Entrada tributada com alíquota zero"}, {"02", "Entrada isenta"},
                      {"03", "Entrada não-tributada"}, {"04", "Entrada imune"}, {"05", "Entrada com suspensão"}, {"49", "Outras entradas"},
                      {"50", "Saída tributada"}, {"51", "Saída tributada com alíquota zero"}, {"52", "Saída isenta"}, {"53", "Saída não-tributada"},
                      {"54", "Saída imune"}, {"55", "Saída com suspensão"}, {"99", "Outras saídas"}}
        Return Enumerable.Range(0, Tabela.GetLength(0)).Select(Function(I) Item(Tabela(I, 0), Tabela(I, 1))).ToList()
    End Function

    ''' <summary>The situation of code CST with the way the tab shows it.</summary>
    Public Shared Function Item(CST As String, Nome As String) As Fonte_Dados_IPI
        Dim Tributada = {"00", "50"}.Contains(CST)
        Return New Fonte_Dados_IPI With {.CST = CST, .Nome = Nome,
            .Configuracao = New Configuracoes_Tela_IPI With {.Codigo = CST, .Configuracao = New Configuracoes_Tela_IPI.Opcoes With {
                .Exibir_IPI = Tributada OrElse {"49", "99"}.Contains(CST), .Obrigar_IPI = Tributada}}}
    End Function

    Public Overrides Function ToString() As String
        Return Descricao
    End Function

End Class
