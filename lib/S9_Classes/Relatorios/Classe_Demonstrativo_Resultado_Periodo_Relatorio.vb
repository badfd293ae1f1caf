Imports System.Collections.ObjectModel
Imports System.Windows
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The statement of results (Classe_Demonstrativo_Resultado_Relatorio) of up to six periods side by side: each
''' period added (Adicionar_Periodo, from the months DataI to DataF) is one block of the report.
''' </summary>
Public Class Classe_Demonstrativo_Resultado_Periodo_Relatorio
    Inherits Classe_Demonstrativo_Resultado_Relatorio

    Public Const Maximo_Periodos As Integer = 6

    Public ReadOnly Property Periodos As New ObservableCollection(Of Periodos)

    ''' <summary>Adds the period of the months DataI to DataF (both required, the last not before the first).</summary>
    Public Sub Adicionar_Periodo()
        If Not DataI.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Inicial", "O campo 'Data Inicial' deve ser preenchido.")
        If Not DataF.HasValue Then Throw New Campo_Obrigatorio_Branco("Data Final", "O campo 'Data Final' deve ser preenchido.")
        Dim Inicio = New Date(DataI.Value.Year, DataI.Value.Month, 1), Fim = New Date(DataF.Value.Year, DataF.Value.Month, 1)
        If Fim < Inicio Then Throw New Campo_Obrigatorio_Branco("Data Final", "A data final não pode ser anterior à data inicial.")
        If Periodos.Count >= Maximo_Periodos Then Throw New InvalidOperationException("É possivel adicionar apenas seis periodos.")
        Periodos.Add(New Periodos With {.DataI = Inicio, .DataF = Fim})
    End Sub

    Public Sub Remover_Periodo(Lista As IEnumerable(Of Periodos))
        For Each Periodo In Lista.ToList()
            Periodos.Remove(Periodo)
        Next
    End Sub

    ''' <summary>Branch, at least one period ("Datas") and (costing by table) the table required; the Corporate options as in one period.</summary>
    Public Overrides Sub Validar()
        If Periodos.Count = 0 Then Throw New Campo_Obrigatorio_Branco("Datas", "Adicione ao menos um período.")
        Dim Datas = (DataI, DataF)
        DataI = Periodos.First().DataI
        DataF = Periodos.First().DataF
        Try
            MyBase.Validar()
        Finally
            DataI = Datas.Item1
            DataF = Datas.Item2
        End Try
    End Sub

    ''' <summary>Reads the statement of each period, opens the report and tells the end (Terminou_Pesquisas).</summary>
    Public Overrides Sub Pesquisar_Resultados()
        Dim Lidas As New List(Of Linha_Demonstrativo_Resultado)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Periodo In Periodos.ToList()
                Lidas.AddRange(Resultado_Periodo(Contexto, Periodo.ToString(), Periodo.DataI, Periodo.DataF.AddMonths(1)))
            Next
        End Using
        Linhas = Lidas
        If Application.Current Is Nothing OrElse Application.Current.Dispatcher.CheckAccess() Then Abrir_Relatorio() Else Application.Current.Dispatcher.Invoke(Sub() Abrir_Relatorio())
        Avisar_Fim_Pesquisas()
    End Sub

End Class
