Imports System.Collections.ObjectModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Base of the reports that set up to nine branches side by side, one column each, over a period:
''' the list of branches with its additions and removals, the dates and the sales read.
''' </summary>
Public MustInherit Class Classe_Relatorio_Varias_Filiais
    Inherits Classe_Relatorio_Periodo

    Public Const Maximo_Filiais As Integer = 9


    ''' <summary>The branches compared, in the order of the columns.</summary>
    Public ReadOnly Property Lista_Filiais As New ObservableCollection(Of View_Funcionarios_Filiais_Permitido)

    ''' <summary>Adds a branch to the list; the message says why it was not added ("" when it was).</summary>
    Public Function Adiciona_Filial(Codigo As String, Nome As String, Ordem As Integer) As String
        If Lista_Filiais.Any(Function(F) F.Ordem = Ordem) Then Return "A filial " & Codigo & " - " & Nome & " já está na lista."
        If Lista_Filiais.Count >= Maximo_Filiais Then Return "É possível adicionar apenas " & Maximo_Filiais & " filiais."
        Lista_Filiais.Add(New View_Funcionarios_Filiais_Permitido With {.Ordem = Ordem, .Codigo = Codigo, .Nome = Nome})
        Return ""
    End Function

    ''' <summary>Removes the branch of the code from the list; the message says why it was not removed ("" when it was).</summary>
    Public Function Remove_Filial(Codigo As String) As String
        Dim Filial = Lista_Filiais.FirstOrDefault(Function(F) F.Codigo = Codigo)
        If Filial Is Nothing Then Return "A filial " & Codigo & " não está na lista."
        Lista_Filiais.Remove(Filial)
        Return ""
    End Function

    Protected Sub Validar()
        If Not Data_Inicial.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial")
        If Not Data_Final.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final")
        If Data_Final.Value.Date < Data_Inicial.Value.Date Then Throw New Campo_Incorreto("Data Final", "A data final não pode ser anterior à data inicial.")
        If Lista_Filiais.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "Adicione ao menos uma filial.")
    End Sub

    ''' <summary>The keys of the branches of the list, in the order of the columns.</summary>
    Protected Function Filiais() As List(Of Integer)
        Return Lista_Filiais.Select(Function(F) F.Ordem).ToList()
    End Function

    ''' <summary>The sales (exit movements not deleted) of the period in the branches of the list.</summary>
    Protected Function Ler_Vendas(Contexto As S9DbContext) As List(Of Movimento)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Inicio = Data_Inicial.Value.Date
        Dim Fim = Data_Final.Value.Date.AddDays(1)
        Dim Ordens = Filiais()
        Return Sem_Orcamentos(Contexto.Set(Of Movimento)().AsNoTracking()).
            Where(Function(M) M.Entrada_Saida = Saida AndAlso Not M.Apagado AndAlso
                              M.Data >= Inicio AndAlso M.Data < Fim AndAlso Ordens.Contains(M.Ordem_Filial)).ToList()
    End Function

    ''' <summary>Adds Valor to the column of the branch at Coluna (0 to 8) of the line and to its total.</summary>
    Protected Shared Sub Somar(Linha As Linha_Vendas_Varias_Filiais, Coluna As Integer, Valor As Decimal)
        Dim Propriedade = GetType(Linha_Vendas_Varias_Filiais).GetProperty("Filial_" & (Coluna + 1))
        Propriedade.SetValue(Linha, CDec(Propriedade.GetValue(Linha)) + Valor)
        Linha.Total += Valor
    End Sub

    ''' <summary>A layout with the header of the period and branches and one summed column per branch after the given ones.</summary>
    Protected Function Novo_Modelo(Titulo As String, Formato As String, ParamArray Primeiras As Coluna_Relatorio()) As Modelo_Relatorio
        Dim Layout As New Modelo_Relatorio(Titulo)
        Layout.Colunas.AddRange(Primeiras)
        For i = 0 To Lista_Filiais.Count - 1
            Layout.Coluna("Filial_" & (i + 1), Lista_Filiais(i).Codigo, Formato, True)
        Next
        Layout.Coluna("Total", "Total", Formato, True)
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Cabecalho.Add(New Campo_Relatorio("Período") With {.Text = Data_Inicial.Value.ToString("dd/MM/yyyy") & " a " & Data_Final.Value.ToString("dd/MM/yyyy")})
        Layout.Cabecalho.Add(New Campo_Relatorio("Filiais") With {.Text = String.Join(", ", Lista_Filiais.Select(Function(F) F.Codigo & " - " & F.Nome))})
        Layout.Paisagem = Lista_Filiais.Count > 4
        Relatorio.Aplica_Imagem(Layout.Imagem, Layout.Imagem.Location, Layout.Imagem.Size)
        Return Layout
    End Function

End Class
