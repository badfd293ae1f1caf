Imports System.Linq.Expressions
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Funcoes

''' <summary>
''' The tax classes (table Classe_Imposto) of one direction (Tipo_Operacao: classes of exits or of entries) and, through
''' Controlador_Operacoes, the operations each class configures (CFOP, states and the ICMS, IPI, PIS/COFINS and ISS rules).
''' </summary>
Public Class Classe_Classe_Imposto
    Inherits S9Classe_Dados(Of Classe_Imposto)
    Implements IClasse_Dados_Busca_Simples

    Private _Tipo_Operacao As Tipos_Operacao = Tipos_Operacao.Saida
    Private _Controlador_Operacoes As Classe_Classe_Imposto_Operacao
    Private _Controlador_Permissoes As Permissoes_Classe_Imposto
    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Classes of exits (Saida) or of entries (Entrada): searches, new rows and codes keep to it.</summary>
    Public Property Tipo_Operacao As Tipos_Operacao
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As Tipos_Operacao)
            _Tipo_Operacao = value
            If _Controlador_Operacoes IsNot Nothing Then _Controlador_Operacoes.Tipo_Operacao = value
            Envia_Propriedade_Alterada("Tipo_Operacao")
            Envia_Propriedade_Alterada("Nome_Tipo_Operacao")
        End Set
    End Property

    ''' <summary>"Saída" or "Entrada", for titles.</summary>
    Public ReadOnly Property Nome_Tipo_Operacao As String
        Get
            Return If(_Tipo_Operacao = Tipos_Operacao.Entrada, "Entrada", "Saída")
        End Get
    End Property

    ''' <summary>"S" or "E", as the rows store the direction.</summary>
    Public ReadOnly Property Codigo_Tipo_Operacao As String
        Get
            Return If(_Tipo_Operacao = Tipos_Operacao.Entrada, "E", "S")
        End Get
    End Property

    ''' <summary>When set, the operations of the class found or started are read into Controlador_Operacoes.</summary>
    Public Property Controla_Operacoes As Boolean

    ''' <summary>A class left out of the searches (the copy of operations does not offer the class being edited).</summary>
    Public Property Ordem_Classe_Imposto_Desconsiderar As Integer

    Public ReadOnly Property Controlador_Operacoes As Classe_Classe_Imposto_Operacao
        Get
            If _Controlador_Operacoes Is Nothing Then _Controlador_Operacoes = New Classe_Classe_Imposto_Operacao With {.Tipo_Operacao = _Tipo_Operacao}
            Return _Controlador_Operacoes
        End Get
    End Property

    Public ReadOnly Property Controlador_Permissoes As Permissoes_Classe_Imposto
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Permissoes_Classe_Imposto
            Return _Controlador_Permissoes
        End Get
    End Property

    ''' <summary>What the current user may do on the tax classes beyond the screen's own rights.</summary>
    Public Class Permissoes_Classe_Imposto
        Private Shared Function Pode_Alterar(Tela As String) As Boolean
            Return Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, Tela, Seguranca.Classe_Segurancas.Tipo_Funcao.Alterar, Nothing, "", False)
        End Function

        Public ReadOnly Property PODE_ALTERAR_CODIGO_CLASSES_IMPOSTOS_SAIDA As Boolean
            Get
                Return Pode_Alterar("Classes_Impostos_Saida")
            End Get
        End Property

        Public ReadOnly Property PODE_ALTERAR_CODIGO_CLASSES_IMPOSTOS_ENTRADA As Boolean
            Get
                Return Pode_Alterar("Classes_Impostos_Entrada")
            End Get
        End Property
    End Class

#Region "Linha"
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Tipo_Operacao = Codigo_Tipo_Operacao
        If Controla_Operacoes Then Controlador_Operacoes.Iniciar_Classe(0)
    End Sub

    ''' <summary>
    ''' Reads the class of this direction whose code (or, with Usar_Ordem, whose Ordem) is Valor. The operations of the
    ''' class come with it when Controla_Operacoes.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Integer, Usar_Ordem As Boolean) As Boolean
        Dim Achou As Boolean
        If Usar_Ordem Then
            Achou = Acha1(Function(C) C.Ordem = Valor, Nothing, True)
        Else
            Dim Codigo As String = Valor.ToString()
            Dim Tipo As String = Codigo_Tipo_Operacao
            Achou = Acha1_Codigo(Function(C) C.Codigo = Codigo AndAlso C.Tipo_Operacao = Tipo, Nothing, True)
        End If
        If Achou AndAlso Controla_Operacoes Then Controlador_Operacoes.Pesquisar(Linha.Ordem, False)
        Return Achou
    End Function

    ''' <summary>Writes the class; a class without a code or a name is refused (Campo_Obrigatorio_Branco "Código", "Nome").</summary>
    Public Overrides Sub Gravar_Linha()
        If Linha IsNot Nothing AndAlso String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código")
        If Linha IsNot Nothing AndAlso String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>The name of another class of this direction that has the code, or "" when none has it.</summary>
    Public Function Busca_Codigo_Repetido(Codigo As Integer) As String
        Dim Texto As String = Codigo.ToString()
        Dim Tipo As String = Codigo_Tipo_Operacao
        Dim Ordem_Atual As Integer = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outra = Contexto.Set(Of Classe_Imposto)().FirstOrDefault(Function(C) C.Codigo = Texto AndAlso C.Tipo_Operacao = Tipo AndAlso C.Ordem <> Ordem_Atual)
            Return If(Outra Is Nothing, "", If(Outra.Nome, ""))
        End Using
    End Function

    ''' <summary>The code of another class of this direction with the name, or 0 when none has it.</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As Integer
        If String.IsNullOrWhiteSpace(Nome) Then Return 0
        Dim Texto As String = Nome.Trim()
        Dim Tipo As String = Codigo_Tipo_Operacao
        Dim Ordem_Atual As Integer = If(Linha Is Nothing, 0, Linha.Ordem)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outra = Contexto.Set(Of Classe_Imposto)().FirstOrDefault(Function(C) C.Nome = Texto AndAlso C.Tipo_Operacao = Tipo AndAlso C.Ordem <> Ordem_Atual)
            Return If(Outra Is Nothing, 0, CInt(Val(Outra.Codigo)))
        End Using
    End Function

    ''' <summary>Gives the current row the code after the highest code of this direction.</summary>
    Public Sub Proximo_Codigo()
        If Linha Is Nothing Then Nova_Linha()
        Dim Tipo As String = Codigo_Tipo_Operacao
        Dim Codigos As List(Of String)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Codigos = Contexto.Set(Of Classe_Imposto)().Where(Function(C) C.Tipo_Operacao = Tipo).Select(Function(C) C.Codigo).ToList()
        End Using
        Linha.Codigo = Classe_Classe_Imposto.Proximo_Codigo_Livre(Codigos).ToString()
    End Sub

    ''' <summary>One more than the highest numeric code (1 when there is none).</summary>
    Public Shared Function Proximo_Codigo_Livre(Codigos As IEnumerable(Of String)) As Integer
        Dim Maior As Integer = 0
        For Each Codigo In Codigos
            Dim Numero As Integer
            If Integer.TryParse(If(Codigo, "").Trim(), Numero) AndAlso Numero > Maior Then Maior = Numero
        Next
        Return Maior + 1
    End Function
#End Region

#Region "Pesquisa"
    ''' <summary>Searches the classes of this direction by code or by part of the name ("" lists them all).</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1)
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Tipo As String = Codigo_Tipo_Operacao
        Dim Desconsiderar As Integer = Ordem_Classe_Imposto_Desconsiderar
        Dim Texto As String = _Texto_Pesquisa
        Dim Consulta = Contexto_Pesquisa.Set(Of Classe_Imposto)().Where(Function(C) C.Tipo_Operacao = Tipo AndAlso C.Ordem <> Desconsiderar)
        If Texto <> "" Then Consulta = Consulta.Where(Function(C) C.Codigo = Texto OrElse C.Nome.Contains(Texto))
        Return Consulta.OrderBy(Function(C) C.Nome)
    End Function
#End Region

End Class
