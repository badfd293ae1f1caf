Imports System.Collections.ObjectModel
Imports System.Globalization
Imports System.IO
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The bank reconciliation (screen Tela_Financeiro_Conciliacao_Bancaria): the statement file of a bank account
''' is read (Le_Arquivo_Extrato_Bancario), the account's recorded entries from a date are read
''' (Le_Lancamentos_Bancarios), and the two are matched (Junta_Lancamentos_Bancarios): each statement line takes the
''' first recorded entry of the same value and, when both have one, the same document; the entries matched are marked
''' Consolidado in the database, the statement lines left over are listed to be posted.
''' </summary>
Public Class Classe_Nexxera

    ''' <summary>
    ''' The detail lines (record type 3, segment E) of a FEBRABAN 240-position statement file: date (positions 143-150,
    ''' DDMMYYYY), value (151-168, two decimals), debit or credit (169), history (177-201) and document (202-240). Other
    ''' records are skipped.
    ''' </summary>
    Public Function Le_Arquivo_Extrato_Bancario(Caminho As String) As ObservableCollection(Of Nexx_Lanc_Bancario)
        Return Ler_Linhas(File.ReadAllLines(Caminho, Text.Encoding.GetEncoding("ISO-8859-1")))
    End Function

    Public Shared Function Ler_Linhas(Linhas As IEnumerable(Of String)) As ObservableCollection(Of Nexx_Lanc_Bancario)
        Dim Lidas As New ObservableCollection(Of Nexx_Lanc_Bancario)
        For Each Texto In Linhas
            If Texto Is Nothing OrElse Texto.Length < 169 Then Continue For
            If Texto(7) <> "3"c OrElse Char.ToUpperInvariant(Texto(13)) <> "E"c Then Continue For
            Dim Data As Date
            Dim Tem_Data = Date.TryParseExact(Texto.Substring(142, 8), "ddMMyyyy", CultureInfo.InvariantCulture, DateTimeStyles.None, Data)
            Dim Centavos As Long
            If Not Long.TryParse(Texto.Substring(150, 18), Centavos) Then Continue For
            Dim Valor = Centavos / 100D
            If Char.ToUpperInvariant(Texto(168)) = "D"c Then Valor = -Valor
            Lidas.Add(New Nexx_Lanc_Bancario With {
                .Data_Lancamento = If(Tem_Data, Data, CType(Nothing, Date?)),
                .Valor = Valor,
                .Descricao = Trecho(Texto, 176, 25),
                .Numero_Documento = Trecho(Texto, 201, 39)})
        Next
        Return Lidas
    End Function

    Private Shared Function Trecho(Texto As String, Inicio As Integer, Tamanho As Integer) As String
        If Texto.Length <= Inicio Then Return ""
        Return Texto.Substring(Inicio, Math.Min(Tamanho, Texto.Length - Inicio)).Trim()
    End Function

    ''' <summary>The recorded entries of the bank account (its Ordem) from the date given on, oldest first, as lines of the screen (already posted).</summary>
    Public Function Le_Lancamentos_Bancarios(A_Partir_De As Date?, Ordem_Conta As Object) As ObservableCollection(Of Nexx_Lanca_Bancario_Tela)
        Dim Conta = If(Ordem_Conta Is Nothing OrElse Not IsNumeric(Ordem_Conta), 0, CInt(Ordem_Conta))
        Dim Desde = If(A_Partir_De, Date.MinValue).Date
        Dim Debito = Classe_Financeiro_Contas_Filtros_v2.Codigo(Credito_Debito.Debito)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Lidos = Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().AsNoTracking().
                Where(Function(L) L.Ordem_Conta_Bancaria = Conta AndAlso L.Data_Emissao >= Desde).
                OrderBy(Function(L) L.Data_Emissao).ThenBy(Function(L) L.Ordem).ToList()
            Return New ObservableCollection(Of Nexx_Lanca_Bancario_Tela)(Lidos.Select(Function(L) New Nexx_Lanca_Bancario_Tela With {
                .Ordem = L.Ordem, .Data_Lancamento = L.Data_Emissao, .Numero_Documento = L.Numero_Documento, .Descricao = L.Descricao,
                .Valor_Lancamento = If(L.Credito_Debito = Debito, -L.Valor, L.Valor), .Consolidado = L.Consolidado, .Lancado = True, .Tela_Origem = L.Tela_Origem}))
        End Using
    End Function

    ''' <summary>
    ''' Matches the statement lines with the recorded entries (see Casar), marks the entries matched Consolidado in the
    ''' database, and returns the recorded entries followed by the statement lines still to be posted.
    ''' </summary>
    Public Function Junta_Lancamentos_Bancarios(Gravados As ObservableCollection(Of Nexx_Lanca_Bancario_Tela), Extrato As IEnumerable(Of Nexx_Lanc_Bancario)) As ObservableCollection(Of Nexx_Lanca_Bancario_Tela)
        Dim Juntos = Casar(Gravados, Extrato)
        Dim Ordens = Juntos.Where(Function(L) L.Consolidado AndAlso L.Ordem <> 0).Select(Function(L) L.Ordem).ToList()
        If Ordens.Count > 0 Then
            Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                For Each Lancamento In Contexto.Set(Of Financeiro_Contas_Bancarias_Lancamentos)().Where(Function(L) Ordens.Contains(L.Ordem) AndAlso Not L.Consolidado).ToList()
                    Lancamento.Consolidado = True
                Next
                Contexto.SaveChanges()
            End Using
        End If
        Return Juntos
    End Function

    ''' <summary>
    ''' Each statement line takes the first recorded entry it has not paired yet with the same value and, when both carry
    ''' a document, the same document, one not yet reconciled first, else one reconciled before (a line posted from a
    ''' statement is written reconciled, and the statement may be read again): that entry becomes Consolidado. An entry
    ''' posted from a statement (Tela_Origem Nexxera) and reconciled pairs only a line of its own document or, neither
    ''' having one, when it is dated on or after the statement's last line: the screen posts a line on the working date,
    ''' after the statement was issued, so an entry dated before it was posted from an earlier statement and pairs none of
    ''' this one's. An entry recorded by hand keeps its own date, inside the statement's period, and document: reconciled,
    ''' it pairs as an open one. A statement line with none is added as a line to post (not Lancado). The recorded entries
    ''' come first, then the lines to post.
    ''' </summary>
    Public Shared Function Casar(Gravados As IEnumerable(Of Nexx_Lanca_Bancario_Tela), Extrato As IEnumerable(Of Nexx_Lanc_Bancario)) As ObservableCollection(Of Nexx_Lanca_Bancario_Tela)
        Dim Resultado As New ObservableCollection(Of Nexx_Lanca_Bancario_Tela)(If(Gravados, Enumerable.Empty(Of Nexx_Lanca_Bancario_Tela)()))
        Dim A_Lancar As New List(Of Nexx_Lanca_Bancario_Tela)
        Dim Casados As New HashSet(Of Nexx_Lanca_Bancario_Tela)
        Dim Linhas = If(Extrato, Enumerable.Empty(Of Nexx_Lanc_Bancario)()).ToList()
        Dim Ultima_Data = Linhas.Max(Function(L) L.Data_Lancamento).GetValueOrDefault()
        For Each Linha In Linhas
            Dim Documento = If(Linha.Numero_Documento, "").Trim()
            Dim Par = Resultado.Where(Function(G) Not Casados.Contains(G) AndAlso G.Valor_Lancamento = Linha.Valor AndAlso
                                                 If(G.Consolidado AndAlso G.Tela_Origem = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tela_De_Origem.Nexxera), If(G.Numero_Documento, "").Trim() = Documento AndAlso (Documento <> "" OrElse G.Data_Lancamento.GetValueOrDefault() >= Ultima_Data),
                                                    Documento = "" OrElse String.IsNullOrWhiteSpace(G.Numero_Documento) OrElse G.Numero_Documento.Trim() = Documento)).
                OrderBy(Function(G) G.Consolidado).FirstOrDefault()
            If Par IsNot Nothing Then
                Casados.Add(Par)
                Par.Consolidado = True
            Else
                A_Lancar.Add(New Nexx_Lanca_Bancario_Tela With {.Data_Lancamento = Linha.Data_Lancamento, .Numero_Documento = Documento,
                                                              .Descricao = Linha.Descricao, .Valor_Lancamento = Linha.Valor, .Consolidado = True, .Lancado = False})
            End If
        Next
        For Each Linha In A_Lancar
            Resultado.Add(Linha)
        Next
        Return Resultado
    End Function

End Class
