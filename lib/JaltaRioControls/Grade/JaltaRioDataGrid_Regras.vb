Imports System.Globalization
Imports System.Reflection
Imports System.Text
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

''' <summary>
''' The rules of the grids that need no screen: reading a row's value by its path, the totals of the footer,
''' the column filters, the rows and cells of an export to a spreadsheet, the column lists written as text.
''' </summary>
Public Module JaltaRioDataGrid_Regras

    Private ReadOnly Cultura As New CultureInfo("pt-BR")

    ''' <summary>Reads the value at a property path of a row ("Cliente.Nome", "Itens[0]", "Acesso[Chave]"); Nothing when a step is missing.</summary>
    Public Function Ler_Valor(Item As Object, Caminho As String) As Object
        If Item Is Nothing OrElse String.IsNullOrWhiteSpace(Caminho) OrElse Caminho.Trim = "." Then Return Item

        Dim Atual As Object = Item
        For Each Parte In Caminho.Trim.Split("."c)
            If Atual Is Nothing Then Return Nothing
            Dim Nome As String = Parte
            Dim Indice As String = Nothing
            Dim Abre As Integer = Parte.IndexOf("["c)
            If Abre >= 0 Then
                Indice = Parte.Substring(Abre + 1).TrimEnd("]"c)
                Nome = Parte.Substring(0, Abre)
            End If

            If Nome <> "" Then
                Dim Propriedade = Atual.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance).
                                  FirstOrDefault(Function(P) P.Name = Nome AndAlso P.GetIndexParameters().Length = 0)
                If Propriedade IsNot Nothing Then
                    Atual = Propriedade.GetValue(Atual, Nothing)
                Else
                    Dim Campo = Atual.GetType().GetField(Nome, BindingFlags.Public Or BindingFlags.Instance)
                    If Campo Is Nothing Then Return Nothing
                    Atual = Campo.GetValue(Atual)
                End If
            End If

            If Indice IsNot Nothing AndAlso Atual IsNot Nothing Then
                Dim Numero As Integer
                If TypeOf Atual Is IList AndAlso Integer.TryParse(Indice, Numero) Then
                    Dim Lista = DirectCast(Atual, IList)
                    Atual = If(Numero >= 0 AndAlso Numero < Lista.Count, Lista(Numero), Nothing)
                ElseIf TypeOf Atual Is IDictionary Then
                    Atual = DirectCast(Atual, IDictionary)(Indice)
                Else
                    Dim Indexador = Atual.GetType().GetProperty("Item", {GetType(String)})
                    Atual = If(Indexador Is Nothing, Nothing, Indexador.GetValue(Atual, {Indice}))
                End If
            End If
        Next
        Return Atual
    End Function

    ''' <summary>True for the number types a total can add up.</summary>
    Public Function E_Numero(Valor As Object) As Boolean
        Select Case Type.GetTypeCode(If(Valor Is Nothing, Nothing, Valor.GetType()))
            Case TypeCode.Byte, TypeCode.SByte, TypeCode.Int16, TypeCode.UInt16, TypeCode.Int32, TypeCode.UInt32,
                 TypeCode.Int64, TypeCode.UInt64, TypeCode.Single, TypeCode.Double, TypeCode.Decimal
                Return True
        End Select
        Return False
    End Function

    ''' <summary>The total of a column: the numbers found at the path of each row; rows without a number count nothing.</summary>
    Public Function Somar(Itens As IEnumerable, Caminho As String) As Decimal
        Dim Total As Decimal = 0
        If Itens Is Nothing Then Return Total
        For Each Item In Itens
            Dim Valor = Ler_Valor(Item, Caminho)
            If E_Numero(Valor) Then Total += Convert.ToDecimal(Valor)
        Next
        Return Total
    End Function

    ''' <summary>The text a cell shows: Sim/Não for booleans, the date alone when it has no time, a format ("N2", "{0:c}") when given.</summary>
    Public Function Texto_Celula(Valor As Object, Optional Formato As String = Nothing) As String
        If Valor Is Nothing OrElse TypeOf Valor Is DBNull Then Return ""
        If TypeOf Valor Is Boolean Then Return If(CBool(Valor), "Sim", "Não")

        If Not String.IsNullOrEmpty(Formato) Then
            If Formato.Contains("{0") Then Return String.Format(Cultura, Formato.Replace("{}", ""), Valor)
            If TypeOf Valor Is IFormattable Then Return DirectCast(Valor, IFormattable).ToString(Formato, Cultura)
        End If

        If TypeOf Valor Is Date Then
            Dim Data = CDate(Valor)
            Return If(Data.TimeOfDay = TimeSpan.Zero, Data.ToString("dd/MM/yyyy", Cultura), Data.ToString("dd/MM/yyyy HH:mm:ss", Cultura))
        End If
        Return Convert.ToString(Valor, Cultura)
    End Function

    ''' <summary>
    ''' True when the row passes every column filter: the text of the cell at each path contains the typed text,
    ''' without regard to case or accents. Empty filters let every row pass.
    ''' </summary>
    Public Function Passa_Filtro(Item As Object, Filtros As IEnumerable(Of KeyValuePair(Of String, String))) As Boolean
        If Filtros Is Nothing Then Return True
        For Each Filtro In Filtros
            If String.IsNullOrWhiteSpace(Filtro.Value) Then Continue For
            Dim Texto = Sem_Acentos(Texto_Celula(Ler_Valor(Item, Filtro.Key)))
            If Not Texto.Contains(Sem_Acentos(Filtro.Value.Trim)) Then Return False
        Next
        Return True
    End Function

    Private Function Sem_Acentos(Texto As String) As String
        Dim Saida As New StringBuilder
        For Each Letra In If(Texto, "").Normalize(NormalizationForm.FormD)
            If CharUnicodeInfo.GetUnicodeCategory(Letra) <> UnicodeCategory.NonSpacingMark Then Saida.Append(Letra)
        Next
        Return Saida.ToString().ToUpperInvariant()
    End Function

    ''' <summary>The rows of an export: for each item of the list, the values at the paths of the exported columns.</summary>
    Public Function Linhas_Exportacao(Itens As IEnumerable, Caminhos As IList(Of String)) As List(Of Object())
        Dim Linhas As New List(Of Object())
        If Itens Is Nothing Then Return Linhas
        For Each Item In Itens
            ' The grid's empty line for a new item is no row of data.
            If Item Is Nothing OrElse Item.GetType().FullName = "MS.Internal.NamedObject" Then Continue For
            Linhas.Add((From Caminho In Caminhos Select Ler_Valor(Item, Caminho)).ToArray())
        Next
        Return Linhas
    End Function

    ''' <summary>The letters of a spreadsheet column: 0 is A, 25 is Z, 26 is AA.</summary>
    Public Function Nome_Coluna_Planilha(Indice As Integer) As String
        Dim Nome As String = ""
        Dim Numero As Integer = Indice + 1
        While Numero > 0
            Dim Resto = (Numero - 1) Mod 26
            Nome = ChrW(AscW("A"c) + Resto) & Nome
            Numero = (Numero - Resto - 1) \ 26
        End While
        Return Nome
    End Function

    ''' <summary>A sheet name a spreadsheet accepts: without []:*?/\, at most 31 letters, not yet used in the workbook.</summary>
    Public Function Nome_Planilha(Nome As String, Existentes As IEnumerable(Of String)) As String
        Dim Limpo As String = New String((From Letra In If(Nome, "") Where "[]:*?/\".IndexOf(Letra) < 0).ToArray()).Trim
        If Limpo = "" Then Limpo = "Planilha"
        If Limpo.Length > 31 Then Limpo = Limpo.Substring(0, 31)

        Dim Usados As New HashSet(Of String)(If(Existentes, {}), StringComparer.OrdinalIgnoreCase)
        Dim Candidato As String = Limpo
        Dim Numero As Integer = 2
        While Usados.Contains(Candidato)
            Dim Sufixo = " (" & Numero & ")"
            Candidato = Limpo.Substring(0, Math.Min(Limpo.Length, 31 - Sufixo.Length)) & Sufixo
            Numero += 1
        End While
        Return Candidato
    End Function

    ''' <summary>
    ''' Adds a sheet to the workbook with the column headers in the first row and one row per item below;
    ''' numbers are written as numbers, everything else as the text the cell shows.
    ''' </summary>
    Public Sub Escrever_Planilha(Documento As SpreadsheetDocument, Nome As String, Cabecalhos As IList(Of String),
                                 Linhas As IEnumerable(Of Object()), Optional Formatos As IList(Of String) = Nothing)

        Dim Livro As WorkbookPart = If(Documento.WorkbookPart, Documento.AddWorkbookPart())
        If Livro.Workbook Is Nothing Then Livro.Workbook = New Workbook()
        Dim Folhas As Sheets = Livro.Workbook.GetFirstChild(Of Sheets)()
        If Folhas Is Nothing Then Folhas = Livro.Workbook.AppendChild(New Sheets())

        Dim Parte = Livro.AddNewPart(Of WorksheetPart)()
        Dim Dados As New SheetData()
        Parte.Worksheet = New Worksheet(Dados)

        Dim Numero_Linha As UInteger = 1
        Dim Cabecalho As New Row With {.RowIndex = Numero_Linha}
        For Indice = 0 To Cabecalhos.Count - 1
            Cabecalho.AppendChild(Celula_Texto(Nome_Coluna_Planilha(Indice) & Numero_Linha, Cabecalhos(Indice)))
        Next
        Dados.AppendChild(Cabecalho)

        For Each Valores In Linhas
            Numero_Linha += 1UI
            Dim Linha As New Row With {.RowIndex = Numero_Linha}
            For Indice = 0 To Valores.Length - 1
                Dim Referencia = Nome_Coluna_Planilha(Indice) & Numero_Linha
                Dim Formato = If(Formatos IsNot Nothing AndAlso Indice < Formatos.Count, Formatos(Indice), Nothing)
                If E_Numero(Valores(Indice)) Then
                    Linha.AppendChild(New Cell With {.CellReference = Referencia, .DataType = CellValues.Number,
                                                     .CellValue = New CellValue(Convert.ToDecimal(Valores(Indice)).ToString(CultureInfo.InvariantCulture))})
                Else
                    Linha.AppendChild(Celula_Texto(Referencia, Texto_Celula(Valores(Indice), Formato)))
                End If
            Next
            Dados.AppendChild(Linha)
        Next
        Parte.Worksheet.Save()

        Dim Nomes = (From Folha In Folhas.Elements(Of Sheet)() Select Folha.Name.Value).ToList()
        Dim Proximo As UInteger = 1
        For Each Folha In Folhas.Elements(Of Sheet)()
            If Folha.SheetId IsNot Nothing AndAlso Folha.SheetId.Value >= Proximo Then Proximo = Folha.SheetId.Value + 1UI
        Next
        Folhas.AppendChild(New Sheet With {.Id = Livro.GetIdOfPart(Parte), .SheetId = Proximo, .Name = Nome_Planilha(Nome, Nomes)})
    End Sub

    Private Function Celula_Texto(Referencia As String, Texto As String) As Cell
        Return New Cell(New InlineString(New Text(If(Texto, "")))) With {.CellReference = Referencia, .DataType = CellValues.InlineString}
    End Function

    ''' <summary>
    ''' Reads a column list written as text: "Cabecalho:Campo:Largura" items split by commas ("Lote:S:200,Data_Validade:Data_Validade:100").
    ''' Underscores of the header become spaces; a field "S" or no field means the header's own name; the width may be left out.
    ''' Returns {header, field, width} per column.
    ''' </summary>
    Public Function Especificacao_Colunas(Texto As String) As List(Of String())
        Dim Colunas As New List(Of String())
        If String.IsNullOrWhiteSpace(Texto) Then Return Colunas
        For Each Item In Texto.Split(","c)
            Dim Partes = Item.Trim.Split(":"c)
            If Partes(0).Trim = "" Then Continue For
            Dim Nome = Partes(0).Trim
            Dim Campo = If(Partes.Length > 1 AndAlso Partes(1).Trim <> "" AndAlso Partes(1).Trim <> "S", Partes(1).Trim, Nome)
            Dim Largura = If(Partes.Length > 2, Partes(2).Trim, "")
            Colunas.Add({Nome.Replace("_", " "), Campo, Largura})
        Next
        Return Colunas
    End Function

    ''' <summary>
    ''' Puts the digits of a text into a mask whose 0 and # stand for digits ("00.00.000"), filling with zeros on the left;
    ''' a text with no digits, or with more digits than the mask holds, stays as it is.
    ''' </summary>
    Public Function Aplicar_Mascara(Texto As String, Mascara As String) As String
        If String.IsNullOrEmpty(Texto) OrElse String.IsNullOrEmpty(Mascara) Then Return Texto
        Dim Digitos As String = New String(Texto.Where(Function(C) Char.IsDigit(C)).ToArray())
        Dim Lugares As Integer = Mascara.Count(Function(C) C = "0"c OrElse C = "#"c)
        If Digitos = "" OrElse Digitos.Length > Lugares Then Return Texto

        Digitos = Digitos.PadLeft(Lugares, "0"c)
        Dim Saida As New StringBuilder
        Dim Proximo As Integer = 0
        For Each C In Mascara
            If C = "0"c OrElse C = "#"c Then
                Saida.Append(Digitos(Proximo))
                Proximo += 1
            Else
                Saida.Append(C)
            End If
        Next
        Return Saida.ToString()
    End Function

End Module
