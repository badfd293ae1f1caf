Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Layout_Configuravel
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The printing fonts of a printer of this computer in the branch (table Configuracoes_Fontes_Impressao): one font and
''' size for every style, or one per style (normal, bold, condensed, titles 1 and 2, extras 1 and 2).
''' </summary>
Public Class Classe_Configuracoes_Fontes
    Inherits S9Classe_Dados(Of Configuracoes_Fontes_Impressao)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The styles with their own font, and the names the screen gives their font and size fields.</summary>
    Private Shared ReadOnly Estilos As (Fonte As String, Nome As String)() = {
        ("Normal", "Normal"), ("Negrito", "Negrito"), ("Condensada", "Condensada"), ("Titulo1", "Título 1"),
        ("Titulo2", "Título 2"), ("Extra1", "Extra 1"), ("Extra2", "Extra 2")}

    ''' <summary>The names of the printers installed in this computer.</summary>
    Public ReadOnly Property Lista_Impressoras As List(Of String)
        Get
            Return Classe_Configuracao_Impressoras.Impressoras_Instaladas()
        End Get
    End Property

    ''' <summary>The kinds of printing the fonts are for: the kinds of print layout (Tipo keeps the kind's code as text).</summary>
    Public ReadOnly Property Lista_Tipos As List(Of Enum_Combo)
        Get
            Return Ex_Enumeradores.Listar(Of Enum_Tipos_Layout)(Nothing).Select(Function(T) New Enum_Combo(T.Valor, CStr(T.Codigo), T.Nome, Nothing)).ToList()
        End Get
    End Property

    ''' <summary>The names of the fonts installed in this computer, in order.</summary>
    Public ReadOnly Property Lista_Fontes As List(Of String)
        Get
            Return Windows.Media.Fonts.SystemFontFamilies.Select(Function(F) F.Source).OrderBy(Function(N) N).ToList()
        End Get
    End Property

    Public Sub Valida_Campos_Obrigatorios()
        Validar(Linha)
    End Sub

    ''' <summary>
    ''' The printer and kind are required, and the fonts with a size above zero: the single one, or each style's.
    ''' </summary>
    Public Shared Sub Validar(Fontes As Configuracoes_Fontes_Impressao)
        If String.IsNullOrWhiteSpace(Fontes.Impressora) Then Throw New Campo_Obrigatorio_Branco("Modelo", "Escolha a impressora.")
        If String.IsNullOrWhiteSpace(Fontes.Tipo) Then Throw New Campo_Obrigatorio_Branco("Tipo", "Escolha o tipo.")
        If Fontes.Fonte_Unica Then
            Exigir_Fonte(Fontes.Fonte, Fontes.Fonte_Tamanho, "Fonte", "Fonte_Tamanho")
            Exit Sub
        End If
        Dim Tipo = GetType(Configuracoes_Fontes_Impressao)
        For Each Estilo In Estilos
            Exigir_Fonte(CStr(Tipo.GetProperty(Estilo.Fonte).GetValue(Fontes)), CDec(Tipo.GetProperty(Estilo.Fonte & "_Tamanho").GetValue(Fontes)),
                         Estilo.Nome, Estilo.Fonte & "_Tamanho")
        Next
    End Sub

    Private Shared Sub Exigir_Fonte(Fonte As String, Tamanho As Decimal, Campo_Fonte As String, Campo_Tamanho As String)
        If String.IsNullOrWhiteSpace(Fonte) Then Throw New Campo_Obrigatorio_Branco(Campo_Fonte, "Escolha a fonte.")
        If Tamanho <= 0 Then Throw New Campo_Obrigatorio_Branco(Campo_Tamanho, "Informe o tamanho da fonte.")
    End Sub

End Class
