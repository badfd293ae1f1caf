Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The contacts made with a customer/supplier (calls, visits: who was spoken to, when, by which
''' employee and what was said). Pesquisar lists those of one register, newest first, in a list
''' whose removed rows Gravar_Lista_Sync deletes; Nova_Linha and Gravar_Linha add or change one.
''' </summary>
Public Class Classe_Cli_For_Efetuados
    Inherits S9Classe_Dados(Of View_Contatos_Efetuados_Tipo)

    Private _Ordem_Cli_For As Integer
    Private _Texto_Filtro As String = ""
    Private _Controlador_Funcionario As Classe_Funcionarios

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The employee who made the contact (by the Apelido the editor shows and compares).</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    ''' <summary>The kind of the contact (Ordem_Tipo_Contato), with the register of the kinds.</summary>
    Public ReadOnly Property Detalhe_Tipo_Contato As New Detalhes_Sub_Tabela(Of Tipo_Contato_Efetuado)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>Reads employees for the contact (the employee search and its row).</summary>
    Public ReadOnly Property Controlador_Funcionario As Classe_Funcionarios
        Get
            If _Controlador_Funcionario Is Nothing Then _Controlador_Funcionario = New Classe_Funcionarios(True, False)
            Return _Controlador_Funcionario
        End Get
    End Property

    ''' <summary>The contact edited; its kind and its employee are read into their lookups, which the save writes back.</summary>
    Public Overrides Property Linha As View_Contatos_Efetuados_Tipo
        Get
            Return MyBase.Linha
        End Get
        Set(value As View_Contatos_Efetuados_Tipo)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Detalhe_Tipo_Contato.Valor_Salvar = value.Ordem_Tipo_Contato
            Detalhe_Funcionario.Valor_Salvar = value.Ordem_Funcionario
        End Set
    End Property

    ''' <summary>A new contact of the register, now, made by the user.</summary>
    Public Overloads Sub Nova_Linha(Ordem_Cli_For As Integer)
        MyBase.Nova_Linha()
        Linha.Ordem_Cli_For = Ordem_Cli_For
        Linha.Data = Now
        Detalhe_Funcionario.Valor_Salvar = Ambiente.Usuario_Atual.Instancia.Ordem
    End Sub

    ''' <summary>
    ''' Writes the contact as one of the register, made by the employee chosen; its kind, employee, person spoken to and
    ''' description are required (Campo_Obrigatorio_Branco).
    ''' </summary>
    Public Overloads Sub Gravar_Linha(Ordem_Cli_For As Integer)
        If Ordem_Cli_For = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Cliente/Fornecedor", "Grave o cadastro antes de registrar um contato.")
        Linha.Ordem_Cli_For = Ordem_Cli_For
        Linha.Ordem_Funcionario = CInt(If(Detalhe_Funcionario.Valor_Salvar, 0))
        Linha.Ordem_Tipo_Contato = CInt(If(Detalhe_Tipo_Contato.Valor_Salvar, 0))
        Linha.Codigo_Tipo_Contato = Convert.ToString(Detalhe_Tipo_Contato.Valor_Chave)
        Linha.Codigo_Funcionario = Convert.ToString(Detalhe_Funcionario.Valor_Chave)
        Linha.Nome_Funcionario = Convert.ToString(Detalhe_Funcionario.Valor_Detalhe)
        If Linha.Ordem_Tipo_Contato = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Tipo")
        If Linha.Ordem_Funcionario = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Funcionário")
        If String.IsNullOrWhiteSpace(Linha.Falou_Com) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Falou Com")
        If String.IsNullOrWhiteSpace(Linha.Descricao) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Descrição")
        If Not Linha.Data.HasValue Then Linha.Data = Now
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Lists the contacts of the register, newest first (Atualizar: read again from the database).</summary>
    Public Overloads Sub Pesquisar(Ordem_Cli_For As Integer, Optional Atualizar As Boolean = False)
        _Ordem_Cli_For = Ordem_Cli_For
        _Texto_Filtro = ""
        Carregar_Lista(Atualizar)
    End Sub

    ''' <summary>Lists the contacts of the register last searched whose person, text or employee holds Texto.</summary>
    Public Sub Filtrar_Lista(Texto As String)
        _Texto_Filtro = If(Texto, "").Trim()
        Carregar_Lista(False)
    End Sub

    Private Sub Carregar_Lista(Atualizar As Boolean)
        If Atualizar Then
            Contexto_Lista.Dispose()
            Contexto_Lista = Nothing
        End If
        Dim Linhas = DirectCast(Monta_Query_Pro(Contexto_Lista), IQueryable(Of View_Contatos_Efetuados_Tipo)).ToList()
        Inicia_Lista_Editavel()
        For Each Contato In Linhas
            Lista.Add(Contato)
        Next
        Envia_Propriedade_Alterada("Lista_Tem_Registros")
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Ordem = _Ordem_Cli_For
        Dim Texto = _Texto_Filtro
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Contatos_Efetuados_Tipo)().Where(Function(C) C.Ordem_Cli_For = Ordem)
        If Texto <> "" Then Consulta = Consulta.Where(Function(C) C.Falou_Com.Contains(Texto) OrElse C.Descricao.Contains(Texto) OrElse C.Nome_Funcionario.Contains(Texto))
        Return Consulta.OrderByDescending(Function(C) C.Data).ThenByDescending(Function(C) C.Ordem)
    End Function

End Class
