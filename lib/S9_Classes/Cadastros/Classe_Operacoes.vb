Imports System.Data.Entity
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the operations register (table Operacoes) of one direction (Operacao: entry or
''' exit, set by Atualiza_Permissoes_Configuracoes): the searches (the direction's operations,
''' internal types left out, filtered by Controlador_Filtro_Entrada/Saida), the row, its branches
''' (Controlador_Operacoes_Filiais), the required fiscal settings, permissions and the checks made
''' before saving and deleting.
''' </summary>
Public Class Classe_Operacoes
    Inherits S9Classe_Dados(Of Operacoes)
    Implements IClasse_Dados_Busca_Simples

    Private _Operacao As Tipos_Operacao = Tipos_Operacao.Saida
    Private _Texto_Pesquisa As String = ""

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The direction of the operations (entry or exit); changing it reads its settings and filters again.</summary>
    Public Property Operacao As Tipos_Operacao
        Get
            Return _Operacao
        End Get
        Set(value As Tipos_Operacao)
            If _Operacao = value Then Exit Property
            _Operacao = value
            _Controlador_Configuracao = Nothing
            Envia_Propriedade_Alterada("Operacao")
            Envia_Propriedade_Alterada("Controlador_Configuracao")
            Envia_Propriedade_Alterada("Lista_Tipos_Operacao")
        End Set
    End Property

    Private Shared ReadOnly _Tipos_Saida As JaltaRio_Funcoes.Lista_Combo = Lista_Tipos(GetType(Operacao_Saida))
    Private Shared ReadOnly _Tipos_Entrada As JaltaRio_Funcoes.Lista_Combo = Lista_Tipos(GetType(Operacao_Entrada))

    ''' <summary>The kinds an operation of the direction may have (Operacoes.Tipo), as the register's kind lists offer them.</summary>
    Public ReadOnly Property Lista_Tipos_Operacao As JaltaRio_Funcoes.Lista_Combo
        Get
            Return If(_Operacao = Tipos_Operacao.Entrada, _Tipos_Entrada, _Tipos_Saida)
        End Get
    End Property

    ''' <summary>
    ''' One entry per code of the kinds' enumerator, under the first name it is declared with, its code as text (as
    ''' Operacoes.Tipo keeps it).
    ''' </summary>
    Public Shared Function Lista_Tipos(Tipo As Type) As JaltaRio_Funcoes.Lista_Combo
        Dim Lista As New JaltaRio_Funcoes.Lista_Combo
        For Each Campo In Tipo.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Static)
            Dim Valor = CType(Campo.GetValue(Nothing), [Enum])
            Dim Codigo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Valor))
            If Not Lista.Any(Function(E) CStr(E.Codigo) = Codigo) Then Lista.Add(New JaltaRio_Funcoes.Enum_Combo(Valor, Codigo, Campo.Name.Replace("_", " "), Nothing))
        Next
        Return Lista
    End Function

    ''' <summary>The code of the direction kept in Operacoes.Entrada_Saida ("E" or "S").</summary>
    Public ReadOnly Property Codigo_Tipo_Operacao As String
        Get
            Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(_Operacao))
        End Get
    End Property

    ''' <summary>Sets the direction and reads the user's permissions and the direction's settings again.</summary>
    Public Sub Atualiza_Permissoes_Configuracoes(Operacao As Tipos_Operacao)
        Me.Operacao = Operacao
        _Controlador_Permissoes = Nothing
        _Controlador_Configuracao = Nothing
        Envia_Propriedade_Alterada("Controlador_Permissoes")
        Envia_Propriedade_Alterada("Controlador_Configuracao")
    End Sub

#Region "Controladores"
    Private _Controlador_Permissoes As Classe_Operacoes_Permissoes
    Private _Controlador_Configuracao As Classe_Operacoes_Configuracoes
    Private _Controlador_Filtro_Entrada As Classe_Configuracoes_Filtros_Operacoes
    Private _Controlador_Filtro_Saida As Classe_Configuracoes_Filtros_Operacoes
    Private _Controlador_Operacoes_Filiais As Classe_Operacoes_Filiais

    ''' <summary>The permissions of the user on the register (read on first use).</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_Operacoes_Permissoes
        Get
            If _Controlador_Permissoes Is Nothing Then _Controlador_Permissoes = New Classe_Operacoes_Permissoes(Ambiente.Usuario_Atual.Instancia.Ordem)
            Return _Controlador_Permissoes
        End Get
    End Property

    ''' <summary>Whether the user may open the settings of the entry operations.</summary>
    Public ReadOnly Property Permite_Abrir_Configuracao_Entrada As Boolean
        Get
            Return Controlador_Permissoes.OPERACOES_ENTRADA_ABRIR_CONFIGURACOES
        End Get
    End Property

    ''' <summary>The settings of the direction (read on first use).</summary>
    Public ReadOnly Property Controlador_Configuracao As Classe_Operacoes_Configuracoes
        Get
            If _Controlador_Configuracao Is Nothing Then _Controlador_Configuracao = New Classe_Operacoes_Configuracoes(_Operacao)
            Return _Controlador_Configuracao
        End Get
    End Property

    ''' <summary>Reads the required fiscal fields of the direction again.</summary>
    Public Sub Atualiza_Propriedades_Obrigatorias_Fiscal()
        Controlador_Configuracao.Pesquisar()
    End Sub

    ''' <summary>The filters of the entry operations search.</summary>
    Public ReadOnly Property Controlador_Filtro_Entrada As Classe_Configuracoes_Filtros_Operacoes
        Get
            If _Controlador_Filtro_Entrada Is Nothing Then _Controlador_Filtro_Entrada = New Classe_Configuracoes_Filtros_Operacoes(Tipos_Operacao.Entrada)
            Return _Controlador_Filtro_Entrada
        End Get
    End Property

    ''' <summary>The filters of the exit operations search.</summary>
    Public ReadOnly Property Controlador_Filtro_Saida As Classe_Configuracoes_Filtros_Operacoes
        Get
            If _Controlador_Filtro_Saida Is Nothing Then _Controlador_Filtro_Saida = New Classe_Configuracoes_Filtros_Operacoes(Tipos_Operacao.Saida)
            Return _Controlador_Filtro_Saida
        End Get
    End Property

    ''' <summary>The branches allowed to use the operation of the row.</summary>
    Public ReadOnly Property Controlador_Operacoes_Filiais As Classe_Operacoes_Filiais
        Get
            If _Controlador_Operacoes_Filiais Is Nothing Then _Controlador_Operacoes_Filiais = New Classe_Operacoes_Filiais
            Return _Controlador_Operacoes_Filiais
        End Get
    End Property

    ''' <summary>
    ''' Adds the branches chosen to the operation's list; the message names those already in it
    ''' ("" when every one was added).
    ''' </summary>
    Public Function Insere_Operacoes_Filiais(Filiais_Selecionadas As List(Of Filiais)) As String
        Dim Repetidas As New List(Of String)
        For Each Filial In Filiais_Selecionadas
            If Not Controlador_Operacoes_Filiais.Adicionar(Filial) Then Repetidas.Add(Filial.Codigo & " - " & Filial.Nome)
        Next
        If Repetidas.Count = 0 Then Return ""
        Return "A(s) filial(ais) a seguir já estava(m) na lista: " & String.Join(", ", Repetidas) & "."
    End Function

    ''' <summary>Takes the branch of code Codigo out of the operation's list.</summary>
    Public Sub Excluir_Filial(Codigo As String)
        Controlador_Operacoes_Filiais.Remover(Codigo)
    End Sub
#End Region

#Region "Pesquisa"
    Private ReadOnly Property Controlador_Filtro As Classe_Configuracoes_Filtros_Operacoes
        Get
            Return If(_Operacao = Tipos_Operacao.Entrada, Controlador_Filtro_Entrada, Controlador_Filtro_Saida)
        End Get
    End Property

    ''' <summary>Searches the operations of the direction whose name or code holds the text, within the filters.</summary>
    Public Overloads Sub Pesquisar(Texto As String) Implements IClasse_Dados_Busca_Simples.Pesquisar
        _Texto_Pesquisa = If(Texto, "").Trim()
        If Controlador_Filtro.Registros_Pagina > 0 Then Qtde_Por_Pagina = Controlador_Filtro.Registros_Pagina
        MyBase.Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Direcao = Codigo_Tipo_Operacao
        Dim Internas = Ambiente.Movimento.Operacoes_Internas_Tipos.ToList()
        Dim Consulta = Contexto_Pesquisa.Set(Of Operacoes)().Where(Function(O) O.Entrada_Saida = Direcao AndAlso Not Internas.Contains(O.Tipo))
        Consulta = Controlador_Filtro.Filtrar(Consulta, _Texto_Pesquisa)
        Return Consulta.OrderBy(Function(O) O.Nome).ThenBy(Function(O) O.Ordem)
    End Function
#End Region

#Region "Linha"
    ''' <summary>A new operation of the direction, with its details and branch list cleared.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Entrada_Saida = Codigo_Tipo_Operacao
        Limpar_Erros()
        Carregar_Detalhes()
    End Sub

    ''' <summary>Reads the operation of code Valor of the direction (of key Valor with Usar_Ordem), with its details.</summary>
    Public Overloads Function Acha1(Valor As Object, Usar_Ordem As Boolean) As Boolean
        If Valor Is Nothing OrElse Not IsNumeric(Valor) Then Return False
        Dim Achou As Boolean
        If Usar_Ordem Then
            Dim Ordem = CInt(Valor)
            Achou = Acha1(Function(O) O.Ordem = Ordem, Nothing, True)
        Else
            Dim Codigo = CLng(Valor).ToString()
            Dim Direcao = Codigo_Tipo_Operacao
            Achou = Acha1_Codigo(Function(O) O.Codigo = Codigo AndAlso O.Entrada_Saida = Direcao, Nothing, True)
        End If
        If Achou Then
            Limpar_Erros()
            Carregar_Detalhes()
        End If
        Return Achou
    End Function

    Private Sub Carregar_Detalhes()
        Dim Plano As Integer
        Integer.TryParse(If(Linha.E_Ordem_Plano_Contas3, ""), Plano)
        Detalhe_Plano_Contas3.Valor_Salvar = If(Plano = 0, Nothing, CObj(Plano))
        Detalhe_Operacao_Fiscal.Valor_Salvar = If(Linha.Ordem_Operacao_Fiscal = 0, Nothing, CObj(Linha.Ordem_Operacao_Fiscal))
        Controlador_Operacoes_Filiais.Pesquisar(Linha.Ordem)
    End Sub

    ''' <summary>
    ''' The code and name of another operation of the direction that already uses Codigo ("" when
    ''' none does).
    ''' </summary>
    Public Function Busca_Codigo_Repitido(Codigo As Object) As String
        Dim Texto = Convert.ToString(Codigo).Trim()
        If Texto = "" Then Return ""
        If IsNumeric(Texto) Then Texto = CLng(Texto).ToString()
        Dim Outra = Outra_Com(Function(O) O.Codigo = Texto)
        Return If(Outra Is Nothing, "", Outra.Codigo & " - " & Outra.Nome)
    End Function

    ''' <summary>The code of another operation of the direction with the same name ("0" when none, as the screen compares it with 0).</summary>
    Public Function Busca_Nome_Repetido(Nome As String) As String
        Dim Texto = If(Nome, "").Trim()
        If Texto = "" Then Return "0"
        Dim Outra = Outra_Com(Function(O) O.Nome = Texto)
        Return If(Outra Is Nothing, "0", Outra.Codigo)
    End Function

    Private Function Outra_Com(Condicao As Linq.Expressions.Expression(Of Func(Of Operacoes, Boolean))) As Operacoes
        Dim Ordem_Atual = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Direcao = Codigo_Tipo_Operacao
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of Operacoes)().AsNoTracking().Where(Condicao).FirstOrDefault(Function(O) O.Entrada_Saida = Direcao AndAlso O.Ordem <> Ordem_Atual)
        End Using
    End Function

    ''' <summary>
    ''' Gives the row the next free code of Campo up to Maximo among the operations that meet
    ''' Condicao (a condition of the table Operacoes, e.g. "Entrada_Saida = 'E'"); Por_Filial counts
    ''' only those of the branch Ordem_Filial (field Campo_Filial); Preencher_Zeros pads the code to
    ''' the width of Maximo. Throws Campo_Incorreto when every code up to Maximo is taken.
    ''' </summary>
    Public Function Proximo_Codigo(Maximo As Long, Campo As String, Por_Filial As Boolean, Ordem_Filial As Integer, Campo_Filial As String, Condicao As String, Preencher_Zeros As Boolean) As Long
        Dim Codigo As Long
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Codigo = Proximo_Codigo_Tabela.Calcular(Contexto, "Operacoes", Maximo, Campo, Por_Filial, Ordem_Filial, Campo_Filial, Condicao)
        End Using
        If Codigo = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "Não há código livre até " & Maximo & ".")
        Linha.Codigo = Proximo_Codigo_Tabela.Formatar(Codigo, Maximo, Preencher_Zeros)
        Return Codigo
    End Function
#End Region

#Region "Gravar e apagar"
    ''' <summary>The exit's type does not allow it to move money (the message is on the type).</summary>
    Public Property Ocorreu_Erro_Saida_Financeiro As Boolean
    ''' <summary>The exit's type does not allow it to move stock.</summary>
    Public Property Ocorreu_Erro_Saida_Estoque As Boolean
    ''' <summary>The entry's type does not allow it to move stock.</summary>
    Public Property Ocorreu_Erro_Entrada_Estoque As Boolean

    Private Sub Limpar_Erros()
        Ocorreu_Erro_Saida_Financeiro = False
        Ocorreu_Erro_Saida_Estoque = False
        Ocorreu_Erro_Entrada_Estoque = False
    End Sub

    ''' <summary>
    ''' Checks the row and writes it with its branches. Throws Campo_Obrigatorio_Branco for a missing code,
    ''' name, name for the note or type, Campo_Incorreto for a repeated code and for a quote or order that moves money or
    ''' stock (Ocorreu_Erro_* tell which).
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Validar_Linha()
        Linha.Entrada_Saida = Codigo_Tipo_Operacao
        Dim Plano = Detalhe_Plano_Contas3.Valor_Salvar
        Linha.E_Ordem_Plano_Contas3 = If(Plano Is Nothing, Nothing, CStr(Plano))
        Linha.Ordem_Operacao_Fiscal = CInt(If(Detalhe_Operacao_Fiscal.Valor_Salvar, 0))
        MyBase.Gravar_Linha()
        Controlador_Operacoes_Filiais.Gravar(Linha.Ordem)
    End Sub

    Private Sub Validar_Linha()
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome")
        If String.IsNullOrWhiteSpace(Linha.Nome_Nota) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Nome para Nota")
        If String.IsNullOrWhiteSpace(Linha.Tipo) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Tipo da Operação")
        Dim Repetido = Busca_Codigo_Repitido(Linha.Codigo)
        If Repetido <> "" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "O código já está em uso pela operação " & Repetido & ".")

        Dim Erro = Erro_Movimentacao(_Operacao, Linha.Tipo, Linha.Movimenta_Dinheiro, Linha.Movimenta_Estoque <> 0)
        If Erro = "" Then Exit Sub
        Ocorreu_Erro_Saida_Financeiro = Erro = "Saida_Financeiro"
        Ocorreu_Erro_Saida_Estoque = Erro = "Saida_Estoque"
        Ocorreu_Erro_Entrada_Estoque = Erro = "Entrada_Estoque"
        Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Tipo", If(Erro = "Saida_Financeiro", "Este tipo de operação não movimenta o financeiro.", "Este tipo de operação não movimenta o estoque."))
    End Sub

    ''' <summary>
    ''' Which movement the type of operation may not make: a quote or a sale order (exit) moves
    ''' neither money ("Saida_Financeiro") nor stock ("Saida_Estoque"); a purchase order (entry)
    ''' moves no stock ("Entrada_Estoque"). "" when the operation may.
    ''' </summary>
    Public Shared Function Erro_Movimentacao(Operacao As Tipos_Operacao, Tipo As String, Movimenta_Dinheiro As Boolean, Movimenta_Estoque As Boolean) As String
        Dim Tipo_Operacao = If(Tipo, "").Trim()
        If Operacao = Tipos_Operacao.Entrada Then
            If Movimenta_Estoque AndAlso Tipo_Operacao = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Operacao_Entrada.Pedido_Compra)) Then Return "Entrada_Estoque"
            Return ""
        End If
        Dim Sem_Movimento = {Operacao_Saida.Orcamento, Operacao_Saida.Pedido_Venda}.Select(Function(T) CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(T)))
        If Not Sem_Movimento.Contains(Tipo_Operacao) Then Return ""
        If Movimenta_Dinheiro Then Return "Saida_Financeiro"
        If Movimenta_Estoque Then Return "Saida_Estoque"
        Return ""
    End Function

    ''' <summary>Whether some movement or customer/supplier register uses the operation (it may then not be deleted).</summary>
    Public Function Verifica_Se_Operacao_Foi_Utilizada() As Boolean
        Dim Ordem = Linha.Ordem
        If Ordem = 0 Then Return False
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of View_Movimento_Pesquisa)().Any(Function(M) M.Ordem_Operacao = Ordem) _
                OrElse Contexto.Set(Of Cli_For)().Any(Function(C) C.Ordem_Operacao_Padrao_Entrada = Ordem OrElse C.Ordem_Operacao_Padrao_Saida = Ordem) _
                OrElse Contexto.Set(Of Operacoes)().Any(Function(O) O.Ordem_Operacao_Fiscal = Ordem AndAlso O.Ordem <> Ordem)
        End Using
    End Function

    ''' <summary>Whether some movement with a fiscal document was made with the operation.</summary>
    Public Function Verifica_Operacao_Movimentada() As Boolean
        Dim Ordem = Linha.Ordem
        If Ordem = 0 Then Return False
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Return Contexto.Set(Of View_Movimento_Pesquisa)().Any(Function(M) M.Ordem_Operacao = Ordem AndAlso M.Modelo_Nota IsNot Nothing AndAlso M.Modelo_Nota <> "")
        End Using
    End Function

    ''' <summary>Deletes the operation and its branch list.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = Linha.Ordem
        MyBase.Apagar_Linha()
        Controlador_Operacoes_Filiais.Inicia_Lista_Nao_Editavel(Of View_Operacoes_Filiais)()
        Controlador_Operacoes_Filiais.Gravar(Ordem)
    End Sub
#End Region

#Region "Detalhes"
    Private _Detalhe_Plano_Contas3 As Detalhes_Sub_Tabela(Of Plano_Contas3)
    Private _Detalhe_Operacao_Fiscal As Detalhes_Sub_Tabela(Of Operacoes)

    ''' <summary>The level 3 account of the plan of accounts the operation's money goes to.</summary>
    Public ReadOnly Property Detalhe_Plano_Contas3 As Detalhes_Sub_Tabela(Of Plano_Contas3)
        Get
            If _Detalhe_Plano_Contas3 Is Nothing Then _Detalhe_Plano_Contas3 = New Detalhes_Sub_Tabela(Of Plano_Contas3)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(P) Not P.Inativo)
            Return _Detalhe_Plano_Contas3
        End Get
    End Property

    ''' <summary>The exit operation used when the movement is turned into a fiscal sale.</summary>
    Public ReadOnly Property Detalhe_Operacao_Fiscal As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            If _Detalhe_Operacao_Fiscal Is Nothing Then _Detalhe_Operacao_Fiscal = New Detalhes_Sub_Tabela(Of Operacoes)(Conexao, "Codigo", "Nome", "Ordem", 0, Function(O) O.Entrada_Saida = "S")
            Return _Detalhe_Operacao_Fiscal
        End Get
    End Property
#End Region

End Class
