Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

Namespace Relatorios.Titulos_Protesto.Protesto_Titulos_Cliente

    ''' <summary>
    ''' The report of a customer's titles withdrawn from protest, sent to him as a PDF: the branch and the customer in
    ''' its header, the titles (description, due date, value) with their total; with Valor_Livre_Contabil the value
    ''' printed is the account's base value, else its total; with Meses_Imprimir_Previsao the customer's other open
    ''' accounts due within that many months follow as the forecast. Exportar_PDF writes it to the file of Exportador.
    ''' </summary>
    Public Class Controlador

        Private ReadOnly _Contas As List(Of View_Financeiro_Contas_Busca)
        Private ReadOnly _Valor_Livre_Contabil As Boolean
        Private ReadOnly _Meses_Imprimir_Previsao As Integer

        Public Sub New(Controlador_Financeiro_Contas As Classe_Financeiro_Contas_v2, Contas As List(Of View_Financeiro_Contas_Busca), Configuracao_Email As Configuracoes_Email,
                       Filial As Filiais, Valor_Livre_Contabil As Boolean, Meses_Imprimir_Previsao As Integer)
            _Contas = If(Contas, New List(Of View_Financeiro_Contas_Busca))
            _Valor_Livre_Contabil = Valor_Livre_Contabil
            _Meses_Imprimir_Previsao = Meses_Imprimir_Previsao
            Modelo = New Modelo_Relatorio(Titulo)
            If Filial IsNot Nothing Then Modelo.Filtro("Filial", If(String.IsNullOrWhiteSpace(Filial.Razao_Social), Filial.Nome, Filial.Razao_Social))
            If Controlador_Financeiro_Contas IsNot Nothing Then Modelo.Filtro("E-mail", Controlador_Financeiro_Contas.Cliente_Email_Busca)
            Dim Campo_Valor = If(Valor_Livre_Contabil, "Valor_Base", "Valor_Total")
            Modelo.Coluna("Descricao", "Descrição").Coluna("Data_Vencimento", "Vencimento", "dd/MM/yyyy").Coluna(Campo_Valor, "Valor", "N2", True)
        End Sub

        Public ReadOnly Property Titulo As String = "Títulos Retirados do Protesto"
        Public ReadOnly Property Modelo As Modelo_Relatorio
        Public Property Exportador As Exportador

        ''' <summary>The report's lines: its title, header, the titles with their total, and the forecast when asked for.</summary>
        Public Function Linhas() As List(Of String)
            Dim Texto As New List(Of String) From {Modelo.Titulo.Text, ""}
            Texto.AddRange(Modelo.Campos_Cabecalho().Select(Function(C) C.Texto_Impresso()))
            Texto.Add("")
            Texto.AddRange(Linhas_Contas(_Contas))
            Dim Previsao = Contas_Previsao()
            If Previsao.Count > 0 Then
                Texto.Add("")
                Texto.Add("Previsão")
                Texto.AddRange(Linhas_Contas(Previsao))
            End If
            Return Texto
        End Function

        Private Function Linhas_Contas(Contas As IEnumerable) As List(Of String)
            Dim Texto As New List(Of String) From {String.Join(" | ", Modelo.Colunas.Select(Function(C) C.Titulo))}
            For Each Conta In Contas
                Texto.Add(String.Join(" | ", Modelo.Colunas.Select(Function(C) Modelo_Relatorio.Formatar(Modelo_Relatorio.Valor(Conta, C.Campo), C.Formato))))
            Next
            For Each Total In Modelo.Totais(Contas)
                Texto.Add("Total: " & Total.Value.ToString("N2"))
            Next
            Return Texto
        End Function

        ''' <summary>The customer's other open accounts due within Meses_Imprimir_Previsao months (none when 0).</summary>
        Private Function Contas_Previsao() As List(Of Financeiro_Contas)
            If _Meses_Imprimir_Previsao <= 0 OrElse _Contas.Count = 0 Then Return New List(Of Financeiro_Contas)
            Dim Ordem_Cli_For = _Contas(0).Ordem_Cli_For
            Dim Ordens = _Contas.Select(Function(C) C.Ordem).ToList()
            Dim Aberta = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
            Dim Ate = Date.Today.AddMonths(_Meses_Imprimir_Previsao)
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                Return Contexto.Set(Of Financeiro_Contas)().AsNoTracking().Where(Function(C) C.Ordem_Cli_For = Ordem_Cli_For AndAlso C.Situacao = Aberta AndAlso
                                                                                     C.Data_Vencimento <= Ate AndAlso Not Ordens.Contains(C.Ordem)).
                                                                                     OrderBy(Function(C) C.Data_Vencimento).ToList()
            End Using
        End Function

        ''' <summary>Writes the report as a PDF to the file of Exportador.</summary>
        Public Sub Exportar_PDF()
            IO.File.WriteAllBytes(Exportador.Caminho_Arquivo, Modulo_Relatorios.Pdf_Texto(Linhas()))
        End Sub

    End Class

End Namespace
