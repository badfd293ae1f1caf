Imports System.Globalization
Imports System.Reflection

''' <summary>
''' The layout of a printed report: its title, the fields of its header, the columns of its rows,
''' the field the rows are grouped by (each group with the subtotals of the summed columns) and the
''' grand totals. Relatorio.Abrir prints the rows of a list with it. The report layouts named by
''' the screens (Relatorio_*) derive from it and declare their header fields as Campo_Relatorio
''' properties.
''' </summary>
Public Class Modelo_Relatorio

    Private Shared ReadOnly Cultura As New CultureInfo("pt-BR")

    Public Sub New()
    End Sub

    Public Sub New(Titulo As String)
        Me.Titulo.Text = Titulo
    End Sub

    Public Property Titulo As New Campo_Relatorio
    ''' <summary>The rows of a layout that brings its own (Relatorio.Abrir1 prints them).</summary>
    Public Property DataSource As IEnumerable
    Public Property Imagem As New Imagem_Relatorio

    ''' <summary>Header lines added by the controller (the filters of the report), after the layout's own fields.</summary>
    Public ReadOnly Property Cabecalho As New List(Of Campo_Relatorio)
    Public ReadOnly Property Colunas As New List(Of Coluna_Relatorio)

    ''' <summary>
    ''' The field of the row the rows are grouped by ("" or Nothing: no groups); "A+B" groups by both
    ''' fields, the group shown as "A - B".
    ''' </summary>
    Public Property Campo_Grupo As String
    ''' <summary>The field of the row holding the colour its line is printed on ("#AARRGGBB"; none: no colour).</summary>
    Public Property Campo_Cor As String
    ''' <summary>Caption printed before the value of each group.</summary>
    Public Property Titulo_Grupo As String = ""
    ''' <summary>Each group starts on a new page.</summary>
    Public Property Quebrar_Pagina As Boolean
    ''' <summary>Pages are printed lying (landscape).</summary>
    Public Property Paisagem As Boolean
    ''' <summary>The margins of the page, in hundredths of an inch (none: the report's own).</summary>
    Public Property Margens As System.Drawing.Printing.Margins

    ''' <summary>Adds a column and returns the layout, so the columns can be listed in one statement.</summary>
    Public Function Coluna(Campo As String, Titulo As String, Optional Formato As String = "", Optional Somar As Boolean = False) As Modelo_Relatorio
        Colunas.Add(New Coluna_Relatorio With {.Campo = Campo, .Titulo = Titulo, .Formato = Formato, .Somar = Somar})
        Return Me
    End Function

    ''' <summary>Adds a header line with a value (the filters used), when there is one.</summary>
    Public Sub Filtro(Rotulo As String, Valor As Object, Optional Formato As String = "")
        If Valor Is Nothing OrElse String.IsNullOrWhiteSpace(Formatar(Valor, Formato)) Then Exit Sub
        Cabecalho.Add(New Campo_Relatorio(Rotulo, Formato) With {.Value = Valor})
    End Sub

    ''' <summary>The header fields: those the layout declares (besides Titulo) without DataField, then Cabecalho.</summary>
    Public Function Campos_Cabecalho() As List(Of Campo_Relatorio)
        Dim Campos = Campos_Declarados().Where(Function(C) String.IsNullOrEmpty(C.DataField)).ToList()
        Campos.AddRange(Cabecalho)
        Return Campos
    End Function

    ''' <summary>The fields printed for each row: those the layout declares with DataField.</summary>
    Public Function Campos_Detalhe() As List(Of Campo_Relatorio)
        Return Campos_Declarados().Where(Function(C) Not String.IsNullOrEmpty(C.DataField)).ToList()
    End Function

    Private Function Campos_Declarados() As List(Of Campo_Relatorio)
        Return (From Propriedade In Me.GetType().GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                Where Propriedade.PropertyType Is GetType(Campo_Relatorio) AndAlso Propriedade.Name <> NameOf(Titulo)
                Select DirectCast(Propriedade.GetValue(Me), Campo_Relatorio)).Where(Function(C) C IsNot Nothing).ToList()
    End Function

    ''' <summary>The value of a field of a row ("A.B" reads B of the row's A; of a DataRow, its column); Nothing when a part is missing.</summary>
    Public Shared Function Valor(Linha As Object, Campo As String) As Object
        Dim Atual = Linha
        For Each Parte In Campo.Split("."c)
            If Atual Is Nothing Then Return Nothing
            If TypeOf Atual Is System.Data.DataRow Then
                Dim Linha_Dados = DirectCast(Atual, System.Data.DataRow)
                Atual = If(Linha_Dados.Table.Columns.Contains(Parte), Linha_Dados(Parte), Nothing)
                Continue For
            End If
            Dim Propriedade = Atual.GetType().GetProperty(Parte)
            If Propriedade Is Nothing Then Return Nothing
            Atual = Propriedade.GetValue(Atual)
        Next
        Return Atual
    End Function

    ''' <summary>A value as printed: with its format in Brazilian notation; Nothing prints "".</summary>
    Public Shared Function Formatar(Valor As Object, Formato As String) As String
        If Valor Is Nothing Then Return ""
        If TypeOf Valor Is IFormattable AndAlso Not String.IsNullOrEmpty(Formato) Then
            Return DirectCast(Valor, IFormattable).ToString(Formato, Cultura)
        End If
        If TypeOf Valor Is Boolean Then Return If(CBool(Valor), "Sim", "Não")
        Return Convert.ToString(Valor, Cultura)
    End Function

    ''' <summary>The totals of the summed columns over the rows (an empty value counts 0).</summary>
    Public Function Totais(Linhas As IEnumerable) As Dictionary(Of String, Decimal)
        Dim Resultado As New Dictionary(Of String, Decimal)
        For Each Somada In Colunas.Where(Function(C) C.Somar)
            Resultado(Somada.Campo) = 0D
        Next
        For Each Linha In Linhas
            For Each Campo In Resultado.Keys.ToList()
                Dim Lido = Valor(Linha, Campo)
                If Lido IsNot Nothing AndAlso Not TypeOf Lido Is DBNull Then Resultado(Campo) += Convert.ToDecimal(Lido)
            Next
        Next
        Return Resultado
    End Function

    ''' <summary>
    ''' The rows split by the value of Campo_Grupo, groups in the order their first row comes, each
    ''' with its totals. Without Campo_Grupo all the rows are one group.
    ''' </summary>
    Public Function Agrupar(Linhas As IEnumerable) As List(Of Grupo_Relatorio)
        Dim Grupos As New List(Of Grupo_Relatorio)
        Dim Por_Chave As New Dictionary(Of String, Grupo_Relatorio)
        For Each Linha In Linhas
            Dim Chave As Object = Nothing
            If Not String.IsNullOrEmpty(Campo_Grupo) Then
                Dim Campos = Campo_Grupo.Split("+"c)
                Chave = If(Campos.Length = 1, Valor(Linha, Campos(0)), String.Join(" - ", Campos.Select(Function(C) Formatar(Valor(Linha, C), ""))))
            End If
            Dim Texto_Chave = Formatar(Chave, "")
            Dim Grupo As Grupo_Relatorio = Nothing
            If Not Por_Chave.TryGetValue(Texto_Chave, Grupo) Then
                Grupo = New Grupo_Relatorio With {.Chave = Chave}
                Por_Chave(Texto_Chave) = Grupo
                Grupos.Add(Grupo)
            End If
            Grupo.Linhas.Add(Linha)
        Next
        For Each Grupo In Grupos
            Grupo.Totais = Totais(Grupo.Linhas)
        Next
        Return Grupos
    End Function

End Class
