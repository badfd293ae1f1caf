Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail layouts (table Configuracoes_Email_Layout): for each kind of e-mail the system sends
''' (Enumerador.Tipo_Tela_Email, kept in Codigo_Configuracao as its code) named layouts with subject, header and footer
''' texts; one of a kind may be its default. The system fields a layout shows are kept marked in Controle_Email
''' (their names, separated by ";"): Campos_Marcados holds them while the layout is edited.
''' </summary>
Public Class Classe_Configuracoes_Email_Layout
    Inherits S9Classe_Dados(Of Configuracoes_Email_Layout)

    Private _Codigo_Pesquisa As String = ""

    ''' <summary>Starts on a new layout (the layouts screen opens on it before a kind or layout is chosen).</summary>
    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Nova_Linha()
    End Sub

    ''' <summary>The code a kind of e-mail is kept under (the enumerator's code, as the screen's kinds list gives it).</summary>
    Public Shared Function Codigo_Tipo(Tipo As Object) As String
        If TypeOf Tipo Is [Enum] Then Return CStr(Ex_Enumeradores.Ler_Codigo(DirectCast(Tipo, [Enum])))
        Return If(Tipo Is Nothing, "", Tipo.ToString())
    End Function

    ''' <summary>The layout of that key, or (0) the default layout of the kind of e-mail; Nothing when there is none.</summary>
    Public Shared Function Layout_Ou_Padrao(Contexto As S9DbContext, Ordem As Integer, Tipo As Object) As Configuracoes_Email_Layout
        If Ordem <> 0 Then Return Contexto.Set(Of Configuracoes_Email_Layout)().AsNoTracking().FirstOrDefault(Function(L) L.Ordem = Ordem)
        Dim Codigo = Codigo_Tipo(Tipo)
        Return Contexto.Set(Of Configuracoes_Email_Layout)().AsNoTracking().Where(Function(L) L.Codigo_Configuracao = Codigo).
            OrderByDescending(Function(L) L.Configuracao_Padrao).FirstOrDefault()
    End Function

    ''' <summary>The layouts of the kinds of e-mail given, by name (for a sending screen's list).</summary>
    Public Shared Function Layouts_Do_Tipo(Contexto As S9DbContext, ParamArray Tipos As Object()) As List(Of Configuracoes_Email_Layout)
        Dim Codigos = Tipos.Select(Function(T) Codigo_Tipo(T)).ToList()
        Return Contexto.Set(Of Configuracoes_Email_Layout)().AsNoTracking().Where(Function(L) Codigos.Contains(L.Codigo_Configuracao)).OrderBy(Function(L) L.Nome_Configuracao).ToList()
    End Function

    ''' <summary>The text of an e-mail: the layout's header, the body and the layout's footer (the body alone without a layout).</summary>
    Public Shared Function Texto_Com_Layout(Layout As Configuracoes_Email_Layout, Corpo As String) As String
        If Layout Is Nothing Then Return Corpo
        Return Layout.Texto_cabecalho & vbCrLf & vbCrLf & Corpo & vbCrLf & vbCrLf & Layout.Texto_rodape
    End Function

    ''' <summary>The e-mail permissions the layout is edited under (given by the sending screen; none: the layouts screen's own).</summary>
    Public Property Permissoes As Permissoes_Email

    ''' <summary>The system fields marked on the layout being edited.</summary>
    Public ReadOnly Property Campos_Marcados As New List(Of String)

    ''' <summary>The layouts of the kind of e-mail, by name; a new layout not yet written is of the kind chosen.</summary>
    Public Overloads Sub Pesquisar(Tipo As Object)
        _Codigo_Pesquisa = Codigo_Tipo(Tipo)
        If Linha_Nova Then Linha.Codigo_Configuracao = _Codigo_Pesquisa
        Pesquisar()
    End Sub

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Codigo = _Codigo_Pesquisa
        Return Contexto_Pesquisa.Set(Of Configuracoes_Email_Layout)().Where(Function(L) L.Codigo_Configuracao = Codigo).OrderBy(Function(L) L.Nome_Configuracao)
    End Function

    ''' <summary>A new layout of the kind of e-mail.</summary>
    Public Overloads Sub Nova_Linha(Tipo As Object)
        MyBase.Nova_Linha()
        Linha.Codigo_Configuracao = Codigo_Tipo(Tipo)
        Carrega_Campos_Do_Sistema(Tipo)
    End Sub

    ''' <summary>
    ''' Makes the layout of that Ordem the current one (a layout has no code of its own: the value is its Ordem); a kind of
    ''' e-mail (Enumerador.Tipo_Tela_Email, as a sending step's Editar_Layout gives it) starts a new layout of that kind.
    ''' </summary>
    Public Sub Setar_Linha(Valor_Localizar As Object, Optional Usar_Ordem As Boolean = True, Optional Novo_Contexto As Boolean = False, Optional Incluir As String() = Nothing)
        If TypeOf Valor_Localizar Is Enumerador.Tipo_Tela_Email Then
            Nova_Linha(Valor_Localizar)
            Exit Sub
        End If
        Dim Ordem = CLng(Val(If(Valor_Localizar, 0)))
        If Ordem <> 0 AndAlso Acha1(Ordem, Incluir, Novo_Contexto) Then
            Carrega_Campos_Do_Sistema(Linha.Codigo_Configuracao)
        End If
    End Sub

    ''' <summary>Reads the marked system fields of the current layout (none on a layout of another kind).</summary>
    Public Sub Carrega_Campos_Do_Sistema(Tipo As Object)
        Campos_Marcados.Clear()
        If Linha Is Nothing OrElse Linha.Codigo_Configuracao <> Codigo_Tipo(Tipo) Then Exit Sub
        Campos_Marcados.AddRange(If(Linha.Controle_Email, "").Split({";"c}, StringSplitOptions.RemoveEmptyEntries))
        Envia_Propriedade_Alterada("Campos_Marcados")
    End Sub

    ''' <summary>Unmarks every system field of the layout.</summary>
    Public Sub Limpar_Valores_Lista()
        Campos_Marcados.Clear()
        Atualiza_Valores()
    End Sub

    ''' <summary>Keeps the marked system fields in the layout.</summary>
    Public Sub Atualiza_Valores()
        If Linha Is Nothing Then Exit Sub
        Linha.Controle_Email = String.Join(";", Campos_Marcados.Distinct())
        Envia_Propriedade_Alterada("Campos_Marcados")
    End Sub

    ''' <summary>Whether another layout of the kind has the name.</summary>
    Public Function Verifica_Se_Ja_Existe(Codigo_Configuracao As String, Nome As String) As Boolean
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Nome_Procurado = If(Nome, "").Trim()
        Return Contexto_Lista.Set(Of Configuracoes_Email_Layout)().Any(Function(L) L.Codigo_Configuracao = Codigo_Configuracao AndAlso L.Nome_Configuracao = Nome_Procurado AndAlso L.Ordem <> Ordem)
    End Function

    ''' <summary>Whether the layout is marked default while another layout of its kind already is.</summary>
    Public Function Verifica_Se_Ja_Existe_Layout_Padrao() As Boolean
        If Linha Is Nothing OrElse Not Linha.Configuracao_Padrao Then Return False
        Dim Codigo = Linha.Codigo_Configuracao, Ordem = Linha.Ordem
        Return Contexto_Lista.Set(Of Configuracoes_Email_Layout)().Any(Function(L) L.Codigo_Configuracao = Codigo AndAlso L.Configuracao_Padrao AndAlso L.Ordem <> Ordem)
    End Function

    ''' <summary>
    ''' The layout needs its kind, a name no other layout of the kind has and, once written, a subject: the new layout's
    ''' panel (UC_Configuracao_Layout_Novo) writes it with its name, and the subject is typed after, on the layouts screen.
    ''' </summary>
    Public Shared Sub Validar(Layout As Configuracoes_Email_Layout)
        If String.IsNullOrWhiteSpace(Layout.Codigo_Configuracao) Then Throw New Campo_Obrigatorio_Branco("Tela", "O campo 'Tela' deve ser preenchido.")
        If String.IsNullOrWhiteSpace(Layout.Nome_Configuracao) Then Throw New Campo_Obrigatorio_Branco("Nome", "O campo 'Nome' deve ser preenchido.")
        If Layout.Ordem <> 0 AndAlso String.IsNullOrWhiteSpace(Layout.Assunto) Then Throw New Campo_Obrigatorio_Branco("Assunto", "O campo 'Assunto' deve ser preenchido.")
    End Sub

    ''' <summary>
    ''' Checks the layout and, when Gravar, writes it (Gravar False: the sending screen only takes the layout, nothing is
    ''' written). Tornar_Padrao: the layout becomes its kind's default, the other one losing it. Refused when the e-mail
    ''' permissions given do not let the user change the e-mail.
    ''' </summary>
    Public Overloads Sub Gravar_Linha(Gravar As Boolean, Optional Tornar_Padrao As Boolean = False)
        If Permissoes IsNot Nothing AndAlso Not Permissoes.PERMITE_ALTERAR_EMAIL Then Throw New Campo_Incorreto("Layout", "O funcionário não tem permissão para alterar o e-mail.")
        Validar(Linha)
        Linha.Nome_Configuracao = Linha.Nome_Configuracao.Trim()
        If Verifica_Se_Ja_Existe(Linha.Codigo_Configuracao, Linha.Nome_Configuracao) Then Throw New Campo_Incorreto("Nome", "O nome digitado já está em uso por outra configuração.")
        If Not Gravar Then Exit Sub
        Atualiza_Valores()
        If Linha.Configuracao_Padrao AndAlso Tornar_Padrao Then
            Dim Codigo = Linha.Codigo_Configuracao, Ordem = Linha.Ordem
            For Each Outro In Contexto_Linha.Set(Of Configuracoes_Email_Layout)().Where(Function(L) L.Codigo_Configuracao = Codigo AndAlso L.Configuracao_Padrao AndAlso L.Ordem <> Ordem).ToList()
                Outro.Configuracao_Padrao = False
            Next
        End If
        MyBase.Gravar_Linha()
    End Sub

End Class
