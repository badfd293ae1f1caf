Imports System.Reflection
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' Printing of a movement with a configurable print layout (Layout_Impressao_Campos): the layout's texts and database
''' fields set out by line and column, its repeating line once per item of the movement; for a booklet
''' (Tipo_Movimento_Financeiro) one copy per account of the movement of the kind asked. Images, borders and boxes have
''' no place in the text the printer gets and are left out. The same text makes the ticket's PDF (Pdf_Texto).
''' </summary>
Public Module Modulo_Relatorios

    ''' <summary>
    ''' Prints the movement Ordem_Movimento (Tipos_Relatorio.Movimento) or its accounts of the kinds Tipos_Conta (else
    ''' of the kind Tipo_Relatorio; Tipo_Movimento_Financeiro, all kinds when neither names one) with the layout
    ''' Ordem_Layout. The printer is the name given as Impressora or as Destino (the other being the booklet's matrix
    ''' flag or -1); Visualizar shows a preview first. Lista_Esta_Vazia when there is nothing to print.
    ''' </summary>
    Public Sub Imprimir_Relatorio_Paginado_v2(Tipo As Tipos_Relatorio, Impressora As Object, Tipo_Relatorio As String, Ordem_Layout As Integer,
                                              Visualizar As Boolean, Paginado As Boolean, Optional Destino As Object = Nothing,
                                              Optional Usar_Destino As Boolean = False, Optional Ordem_Movimento As Integer = 0,
                                              Optional Tipos_Conta As IEnumerable(Of String) = Nothing)
        Dim Nome_Impressora = If(TypeOf Destino Is String AndAlso CStr(Destino) <> "", CStr(Destino), If(TypeOf Impressora Is String, CStr(Impressora), Nothing))
        If Tipos_Conta Is Nothing Then Tipos_Conta = If(String.IsNullOrEmpty(Tipo_Relatorio), New String() {}, {Tipo_Relatorio})
        Dim Linhas = Texto_Movimento(Ordem_Layout, Ordem_Movimento, If(Tipo = Tipos_Relatorio.Tipo_Movimento_Financeiro, Tipos_Conta, Nothing))
        Dim Modelo As New Modelo_Relatorio("")
        Modelo.Coluna("Texto", "")
        Relatorio.Abrir(Linhas.Select(Function(L) New With {.Texto = L}).ToList(), Modelo, Not Visualizar, Impressora:=Nome_Impressora)
    End Sub

    ''' <summary>
    ''' The lines of the movement Ordem_Movimento in the layout Ordem_Layout, as they are printed; with Contas_Dos_Tipos
    ''' (kinds of account, none for all) one copy per account of the movement of those kinds, as a booklet.
    ''' Lista_Esta_Vazia when there is nothing to print.
    ''' </summary>
    Public Function Texto_Movimento(Ordem_Layout As Integer, Ordem_Movimento As Integer, Optional Contas_Dos_Tipos As IEnumerable(Of String) = Nothing) As List(Of String)
        If Ordem_Movimento = 0 Then Throw New Lista_Esta_Vazia("Movimento", "Não há movimento para imprimir.")
        Dim Linhas As New List(Of String)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Campos = Contexto.Set(Of Layout_Impressao_Campos)().AsNoTracking().Where(Function(C) C.Ordem_Layout_Impressao = Ordem_Layout).ToList()
            If Campos.Count = 0 Then Throw New Lista_Esta_Vazia("Layout", "O layout escolhido não tem campos.")
            Dim Movimento = Contexto.Set(Of Movimento)().AsNoTracking().FirstOrDefault(Function(M) M.Ordem = Ordem_Movimento)
            If Movimento Is Nothing Then Throw New Lista_Esta_Vazia("Movimento", "Não há movimento para imprimir.")
            Dim Itens = Contexto.Set(Of View_Movimento_Prod_Serv)().AsNoTracking().Where(Function(I) I.Ordem_Movimento = Ordem_Movimento AndAlso Not I.Linha_Excluida).ToList()
            Dim Ordem_Cli_For = Movimento.Ordem_Cli_For
            Dim Cliente = Contexto.Set(Of Cli_For)().AsNoTracking().FirstOrDefault(Function(C) C.Ordem = Ordem_Cli_For)
            If Contas_Dos_Tipos IsNot Nothing Then
                Dim Acertos = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Where(Function(F) F.Ordem_Movimento = Ordem_Movimento).Select(Function(F) F.Ordem)
                Dim Contas = Contas_Dos_Acertos(Contexto.Set(Of Financeiro_Contas)().AsNoTracking(), Acertos, Contas_Dos_Tipos.ToList()).ToList()
                If Contas.Count = 0 Then Throw New Lista_Esta_Vazia("Contas", "O movimento não tem contas deste tipo para imprimir.")
                For Each Conta In Contas
                    Linhas.AddRange(Montar_Texto(Campos, {Conta, Movimento, Cliente}, Itens))
                    Linhas.Add("")
                Next
            Else
                Linhas.AddRange(Montar_Texto(Campos, {Movimento, Cliente}, Itens))
            End If
        End Using
        Return Linhas
    End Function

    ''' <summary>The accounts made by the settlements Acertos of the kinds Tipos (every kind when none), by due date.</summary>
    Public Function Contas_Dos_Acertos(Contas As IQueryable(Of Financeiro_Contas), Acertos As IQueryable(Of Integer), Tipos As List(Of String)) As IQueryable(Of Financeiro_Contas)
        Dim Todos_Tipos = Tipos.Count = 0
        Return Contas.Where(Function(C) Acertos.Contains(C.Ordem_Formas_Recebimento_Pagamento) AndAlso (Todos_Tipos OrElse Tipos.Contains(C.Tipo))).
            OrderBy(Function(C) C.Data_Vencimento)
    End Function

    ''' <summary>
    ''' A PDF of lines of text set out in columns (a ticket, as its layout writes it): A4 pages in the PDF's own
    ''' Courier at 10 points, its Windows Latin encoding keeping the accented letters (any other character is written
    ''' "?"), as many lines a page as fit.
    ''' </summary>
    Public Function Pdf_Texto(Linhas As IEnumerable(Of String)) As Byte()
        Const Largura As Integer = 595, Altura As Integer = 842, Margem As Integer = 36, Entrelinha As Integer = 12
        Dim Por_Pagina = (Altura - 2 * Margem) \ Entrelinha
        Dim Todas = Linhas.Select(Function(L) If(L, "").Replace(vbCr, "").Replace(vbLf, "")).ToList()
        Dim Qtde_Paginas = Math.Max(1, (Todas.Count + Por_Pagina - 1) \ Por_Pagina)
        Dim Latin = Text.Encoding.GetEncoding(1252, Text.EncoderFallback.ReplacementFallback, Text.DecoderFallback.ReplacementFallback)
        Dim Objetos As New List(Of String) From {
            "<< /Type /Catalog /Pages 2 0 R >>",
            "<< /Type /Pages /Count " & Qtde_Paginas & " /Kids [" & String.Join(" ", Enumerable.Range(0, Qtde_Paginas).Select(Function(P) (4 + 2 * P) & " 0 R")) & "] >>",
            "<< /Type /Font /Subtype /Type1 /BaseFont /Courier /Encoding /WinAnsiEncoding >>"}
        For Pagina = 0 To Qtde_Paginas - 1
            Dim Conteudo As New Text.StringBuilder("BT /F1 10 Tf " & Entrelinha & " TL " & Margem & " " & (Altura - Margem - 10) & " Td")
            For Each Linha In Todas.Skip(Pagina * Por_Pagina).Take(Por_Pagina)
                Conteudo.Append(vbLf).Append("(").Append(Linha.Replace("\", "\\").Replace("(", "\(").Replace(")", "\)")).Append(") Tj T*")
            Next
            Conteudo.Append(vbLf).Append("ET")
            Objetos.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 " & Largura & " " & Altura & "] /Resources << /Font << /F1 3 0 R >> >> /Contents " & (5 + 2 * Pagina) & " 0 R >>")
            Objetos.Add("<< /Length " & Latin.GetByteCount(Conteudo.ToString()) & " >>" & vbLf & "stream" & vbLf & Conteudo.ToString() & vbLf & "endstream")
        Next
        Using Saida As New IO.MemoryStream
            Dim Escrever = Sub(Texto As String)
                               Dim Bytes = Latin.GetBytes(Texto)
                               Saida.Write(Bytes, 0, Bytes.Length)
                           End Sub
            Escrever("%PDF-1.4" & vbLf)
            Dim Posicoes As New List(Of Long)
            For I = 0 To Objetos.Count - 1
                Posicoes.Add(Saida.Position)
                Escrever((I + 1) & " 0 obj" & vbLf & Objetos(I) & vbLf & "endobj" & vbLf)
            Next
            Dim Inicio_Xref = Saida.Position
            Escrever("xref" & vbLf & "0 " & (Objetos.Count + 1) & vbLf & "0000000000 65535 f " & vbLf)
            For Each Posicao In Posicoes
                Escrever(Posicao.ToString("0000000000") & " 00000 n " & vbLf)
            Next
            Escrever("trailer" & vbLf & "<< /Size " & (Objetos.Count + 1) & " /Root 1 0 R >>" & vbLf & "startxref" & vbLf & Inicio_Xref & vbLf & "%%EOF" & vbLf)
            Return Saida.ToArray()
        End Using
    End Function

    ''' <summary>The value of a field: the first of the rows given that has it, formatted; "" when none has it.</summary>
    Public Function Valor_Campo(Registros As IEnumerable(Of Object), Campo As String) As String
        For Each Registro In Registros
            If Registro Is Nothing Then Continue For
            Dim Propriedade = Registro.GetType().GetProperty(Campo, BindingFlags.Public Or BindingFlags.Instance Or BindingFlags.IgnoreCase)
            If Propriedade Is Nothing Then Continue For
            Dim Valor = Propriedade.GetValue(Registro)
            If Valor Is Nothing Then Return ""
            If TypeOf Valor Is Date Then Return CDate(Valor).ToString("dd/MM/yyyy")
            If TypeOf Valor Is Decimal Then Return CDec(Valor).ToString("N2")
            Return Valor.ToString()
        Next
        Return ""
    End Function

    ''' <summary>
    ''' The text of a layout for the rows given: each line's texts and fields at their columns; the repeating line's
    ''' fields once per item (from the item first, then the rows).
    ''' </summary>
    Public Function Montar_Texto(Campos As IEnumerable(Of Layout_Impressao_Campos), Registros As IEnumerable(Of Object), Itens As IEnumerable(Of Object)) As List(Of String)
        Dim Codigo = Function(T As Classe_Layout_Impressao.Tipos_Campo) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T))
        Dim Texto = {Codigo(Classe_Layout_Impressao.Tipos_Campo.Texto), Codigo(Classe_Layout_Impressao.Tipos_Campo.Texto_Fixo)}
        Dim Banco = Codigo(Classe_Layout_Impressao.Tipos_Campo.Campo_Banco)
        Dim Repeticao = {Codigo(Classe_Layout_Impressao.Tipos_Campo.Linha_Repeticao), Codigo(Classe_Layout_Impressao.Tipos_Campo.Item)}
        Dim Numero = Function(S As String) If(IsNumeric(S), CInt(S), 0)
        Dim Escrever = Function(Da_Linha As IEnumerable(Of Layout_Impressao_Campos), Fontes As IEnumerable(Of Object)) As String
                           Dim Linha As New Text.StringBuilder
                           For Each Campo In Da_Linha.OrderBy(Function(C) Numero(C.Coluna))
                               Dim Valor = If(Texto.Contains(Campo.Tipo_Campo), Campo.Campo_Nome, Valor_Campo(Fontes, Campo.Campo_Banco))
                               If Linha.Length < Numero(Campo.Coluna) Then Linha.Append(" "c, Numero(Campo.Coluna) - Linha.Length) Else If Linha.Length > 0 Then Linha.Append(" ")
                               Linha.Append(Valor)
                           Next
                           Return Linha.ToString()
                       End Function
        Dim Linhas As New List(Of String)
        For Each Da_Linha In Campos.Where(Function(C) Texto.Contains(C.Tipo_Campo) OrElse C.Tipo_Campo = Banco OrElse Repeticao.Contains(C.Tipo_Campo)).
                                    GroupBy(Function(C) Numero(C.Linha)).OrderBy(Function(G) G.Key)
            If Da_Linha.Any(Function(C) Repeticao.Contains(C.Tipo_Campo)) Then
                For Each Item In Itens
                    Linhas.Add(Escrever(Da_Linha, {Item}.Concat(Registros)))
                Next
            Else
                Linhas.Add(Escrever(Da_Linha, Registros))
            End If
        Next
        Return Linhas
    End Function

End Module
