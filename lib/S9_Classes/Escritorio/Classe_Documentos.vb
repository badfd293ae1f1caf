Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The documents register (table View_Documentos): files attached to customers / suppliers or movements, each
''' seen by the employee who stored it and by those its permissions list (View_Documento_Funcionarios). The search
''' lists them by title with the filter's area, kinds and what they are attached to.
''' </summary>
Public Class Classe_Documentos
    Inherits S9Classe_Dados(Of View_Documentos)
    Implements IClasse_Dados_Busca_Simples

    Private _Texto As String = ""
    Private _Controlador_Filtro As Classe_Documentos_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        AddHandler Detalhe_Documento_Area.Valor_SalvarChanged, Sub()
                                                                   If Linha IsNot Nothing Then Linha.Ordem_Area = CInt(Val(If(Detalhe_Documento_Area.Valor_Salvar, 0)))
                                                               End Sub
    End Sub

    ''' <summary>The area of the document.</summary>
    Public ReadOnly Property Detalhe_Documento_Area As New Detalhes_Sub_Tabela(Of Documentos_Areas, View_Documentos)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")

    ''' <summary>The search filter (the screens that attach documents set what they attach to).</summary>
    Public Property Controlador_Filtro As Classe_Documentos_Filtros
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Classe_Documentos_Filtros
            Return _Controlador_Filtro
        End Get
        Set(value As Classe_Documentos_Filtros)
            _Controlador_Filtro = value
        End Set
    End Property

#Region "Pesquisa"

    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto = If(Texto, "").Trim()
        Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Usuario = Ordem_Usuario_Atual()
        Dim Permitidos = Contexto_Pesquisa.Set(Of View_Documento_Funcionarios)().Where(Function(P) P.Ordem_Funcionario = Usuario).Select(Function(P) P.Ordem_Pai)
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Documentos)().Where(Function(D) D.Ordem_Funcionario = Usuario OrElse Permitidos.Contains(D.Ordem))
        If _Texto <> "" Then Consulta = Consulta.Where(Function(D) D.Titulo.Contains(_Texto))
        Dim Filtro = Controlador_Filtro
        If Filtro.Ordem_Cli_For <> 0 Then
            Dim Cli_For = Filtro.Ordem_Cli_For
            Consulta = Consulta.Where(Function(D) D.Ordem_Cli_For = Cli_For)
        End If
        If Filtro.Ordem_Movimento <> 0 Then
            Dim Movimento = Filtro.Ordem_Movimento
            Consulta = Consulta.Where(Function(D) D.Ordem_Movimento = Movimento)
        End If
        If Filtro.Ordem_Prod_Serv <> 0 Then
            Dim Prod_Serv = Filtro.Ordem_Prod_Serv
            Consulta = Consulta.Where(Function(D) D.Ordem_Prod_Serv = Prod_Serv)
        End If
        If Filtro.Ordem_Area <> 0 Then
            Dim Area = Filtro.Ordem_Area
            Consulta = Consulta.Where(Function(D) D.Ordem_Area = Area)
        End If
        If Filtro.Ordem_Funcionario <> 0 Then
            Dim Funcionario = Filtro.Ordem_Funcionario
            Consulta = Consulta.Where(Function(D) D.Ordem_Funcionario = Funcionario)
        End If
        If Filtro.Tipo_Vencidas Then
            Dim Hoje = Date.Today
            Consulta = Consulta.Where(Function(D) D.Data_Alterar < Hoje)
        End If
        Dim Tipos = Filtro.Tipos_Marcados()
        If Tipos.Count > 0 Then Consulta = Consulta.Where(Function(D) Tipos.Contains(D.Tipo))
        Return Consulta.OrderBy(Function(D) D.Titulo)
    End Function

    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Achou = MyBase.Acha1(Ordem, Incluir, Novo_Contexto)
        If Achou Then Detalhe_Documento_Area.Valor_Salvar = If(Linha.Ordem_Area = 0, Nothing, CObj(Linha.Ordem_Area))
        Return Achou
    End Function

#End Region

#Region "Gravação"

    ''' <summary>A new document is attached to what the filter names (the customer / supplier, movement or product open).</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Cli_For = Controlador_Filtro.Ordem_Cli_For
        Linha.Ordem_Movimento = Controlador_Filtro.Ordem_Movimento
        Linha.Ordem_Prod_Serv = Controlador_Filtro.Ordem_Prod_Serv
        Linha.Tipo = "Outros"
        Detalhe_Documento_Area.Valor_Salvar = Nothing
    End Sub

    ''' <summary>Reads the file into the document: its content in base 64, its name and its kind by extension.</summary>
    Public Sub Carrega_Novo_Arquivo(Arquivo As String)
        Dim Tipo = Tipo_Stream_Do_Arquivo(Arquivo)
        Linha.Arquivo = Convert.ToBase64String(IO.File.ReadAllBytes(Arquivo))
        Linha.Nome_Arquivo = IO.Path.GetFileName(Arquivo)
        Linha.Tipo_Stream = Tipo.ToString()
        If String.IsNullOrWhiteSpace(Linha.Titulo) Then Linha.Titulo = IO.Path.GetFileNameWithoutExtension(Arquivo)
    End Sub

    ''' <summary>How the documents screen shows a file, by its extension: 9999 image, 4 HTML, else the text control's format.</summary>
    Public Shared Function Tipo_Stream_Do_Arquivo(Arquivo As String) As Integer
        Select Case IO.Path.GetExtension(If(Arquivo, "")).ToLowerInvariant()
            Case ".png", ".jpg", ".jpeg", ".bmp", ".gif" : Return 9999
            Case ".htm", ".html" : Return 4
            Case ".rtf" : Return 8
            Case ".txt", ".xml" : Return 16
            Case ".pdf" : Return 512
            Case ".doc" : Return 64
            Case ".docx" : Return 4096
            Case Else
                Throw New Campo_Incorreto("Arquivo", "O formato do arquivo '" & IO.Path.GetFileName(Arquivo) & "' não é aceito.")
        End Select
    End Function

    ''' <summary>Writes the document's content to a file (to open or print it).</summary>
    Public Shared Sub Gravar_Documento_Disco(Conteudo As Byte(), Caminho As String)
        IO.File.WriteAllBytes(Caminho, Conteudo)
    End Sub

    ''' <summary>Saves the document; a new one is the user's, dated now. Title and file are required.</summary>
    Public Overrides Sub Gravar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Titulo) Then Throw New Campo_Obrigatorio_Branco("Título")
        If String.IsNullOrEmpty(Linha.Arquivo) Then Throw New Campo_Obrigatorio_Branco("Documento", "Escolha o arquivo do documento.")
        If Linha.Ordem = 0 Then
            Linha.Ordem_Funcionario = Ordem_Usuario_Atual()
            Linha.Data_Cadastro = Date.Now
        End If
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Deletes the document and its permissions.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = Linha.Ordem
        MyBase.Apagar_Linha()
        Dim Permissoes As New Classe_Escritorio_Seguranca(Of View_Documento_Grupos, View_Documento_Funcionarios) With {.Ordem_Pai = Ordem}
        Permissoes.Atualizar_Funcionarios()
        Permissoes.Atualiza_Grupos()
    End Sub

    Public Sub Acha_Seguranca_Funcionario(Seguranca As Classe_Escritorio_Seguranca(Of View_Documento_Grupos, View_Documento_Funcionarios))
        Seguranca.Ordem_Pai = Linha.Ordem
        Seguranca.Carregar_Funcionarios()
    End Sub

    Public Sub Acha_Seguranca_Grupo(Seguranca As Classe_Escritorio_Seguranca(Of View_Documento_Grupos, View_Documento_Funcionarios))
        Seguranca.Ordem_Pai = Linha.Ordem
        Seguranca.Carregar_Grupos()
    End Sub

#End Region

End Class
