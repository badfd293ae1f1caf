Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The fiscal documents the note of a movement references (table View_Movimento_Documentos_Fiscais_Referenciados_V103):
''' setting Ordem_Movimento reads them into Lista and starts a new one; Gravar_Linha checks and writes the one being
''' typed; Preenche_Documento_Fiscal_Atraves_Saida takes the authorised NF-e of another movement.
''' </summary>
Public Class Classe_Movimento_Documentos_Fiscais_Referenciados
    Inherits S9Classe_Dados(Of View_Movimento_Documentos_Fiscais_Referenciados_V103)

    Public Const Tipo_NFe As String = "NFe"
    Public Const Tipo_CTe As String = "CTe"
    Public Const Tipo_NF As String = "NF"
    Public Const Tipo_NF_Produtor As String = "NFP"
    Public Const Tipo_ECF As String = "ECF"

    Private _Ordem_Movimento As Integer

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The issuer of a referenced paper or producer note.</summary>
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For, View_Movimento_Documentos_Fiscais_Referenciados_V103)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Property Ordem_Movimento As Integer
        Get
            Return _Ordem_Movimento
        End Get
        Set(value As Integer)
            _Ordem_Movimento = value
            Pesquisar_Movimento()
            Nova_Linha()
        End Set
    End Property

    Public Overrides Property Linha As View_Movimento_Documentos_Fiscais_Referenciados_V103
        Get
            Return MyBase.Linha
        End Get
        Set(value As View_Movimento_Documentos_Fiscais_Referenciados_V103)
            MyBase.Linha = value
            If value IsNot Nothing Then Detalhe_Fornecedor.Valor_Salvar = value.Ordem_Fornecedor
        End Set
    End Property

    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Ordem_Movimento = _Ordem_Movimento
        Linha.Tipo_Nota = ""
        Linha.Tipo_Documento = ""
        Linha.Chave_Acesso = ""
        Linha.Modelo = ""
        Linha.Serie = ""
    End Sub

    Private Sub Pesquisar_Movimento()
        Dim Ordem = _Ordem_Movimento
        Executa_Pesquisa(Contexto_Lista.Set(Of View_Movimento_Documentos_Fiscais_Referenciados_V103)().
                            Where(Function(D) D.Ordem_Movimento = Ordem).OrderBy(Function(D) D.Ordem), 0, True)
    End Sub

    ''' <summary>Whether nothing was typed on the document being edited.</summary>
    Public Shared Function Vazio(D As View_Movimento_Documentos_Fiscais_Referenciados_V103) As Boolean
        Return D Is Nothing OrElse (String.IsNullOrEmpty(D.Tipo_Nota) AndAlso String.IsNullOrEmpty(D.Chave_Acesso) AndAlso
                                    String.IsNullOrEmpty(D.Modelo) AndAlso String.IsNullOrEmpty(D.Serie) AndAlso D.Numero_Documento = 0 AndAlso
                                    D.Ordem_Fornecedor = 0 AndAlso D.Ordem_ECF = 0 AndAlso D.Sequencial_ECF = 0 AndAlso Not D.Data_Emissao.HasValue)
    End Function

    ''' <summary>
    ''' Checks a referenced document: its kind; the 44-digit key of an NF-e or CT-e; model, series, number, date and
    ''' issuer of a paper or producer note; model, printer and counter of a coupon.
    ''' </summary>
    Public Shared Sub Validar(D As View_Movimento_Documentos_Fiscais_Referenciados_V103)
        If String.IsNullOrWhiteSpace(D.Tipo_Nota) Then Throw New Campo_Obrigatorio_Branco("Tipo Doc. Ref.", "Informe o tipo do documento referenciado.")
        Select Case D.Tipo_Nota
            Case Tipo_NFe, Tipo_CTe
                If String.IsNullOrWhiteSpace(D.Chave_Acesso) Then Throw New Campo_Obrigatorio_Branco("Chave NF-e", "Informe a chave de acesso do documento referenciado.")
                If D.Chave_Acesso.Trim().Length <> 44 OrElse Not D.Chave_Acesso.Trim().All(AddressOf Char.IsDigit) Then
                    Throw New Campo_Incorreto("Chave NF-e", "A chave de acesso deve ter 44 dígitos.")
                End If
            Case Tipo_ECF
                If String.IsNullOrWhiteSpace(D.Modelo) Then Throw New Campo_Obrigatorio_Branco("Modelo", "Informe o modelo do cupom fiscal.")
                If D.Ordem_ECF = 0 Then Throw New Campo_Obrigatorio_Branco("Série ECF", "Informe o número do ECF.")
                If D.Sequencial_ECF = 0 Then Throw New Campo_Obrigatorio_Branco("Sequêncial ECF", "Informe o COO do cupom fiscal.")
            Case Else
                If String.IsNullOrWhiteSpace(D.Modelo) Then Throw New Campo_Obrigatorio_Branco("Modelo", "Informe o modelo da nota referenciada.")
                If String.IsNullOrWhiteSpace(D.Serie) Then Throw New Campo_Obrigatorio_Branco("Série", "Informe a série da nota referenciada.")
                If D.Numero_Documento = 0 Then Throw New Campo_Obrigatorio_Branco("Núm. Documento", "Informe o número da nota referenciada.")
                If Not D.Data_Emissao.HasValue Then Throw New Campo_Obrigatorio_Branco("Data de Emissão", "Informe a data de emissão da nota referenciada.")
                If D.Ordem_Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "Informe o emitente da nota referenciada.")
        End Select
    End Sub

    ''' <summary>Checks (when asked) and writes the document being typed, then reads the list again and starts a new one.</summary>
    Public Overloads Sub Gravar_Linha(Validar_Dados As Boolean)
        Linha.Ordem_Movimento = _Ordem_Movimento
        Linha.Ordem_Fornecedor = CInt(Val(If(Detalhe_Fornecedor.Valor_Salvar, 0)))
        If Validar_Dados Then Validar(Linha)
        ' A movement not written yet (the exchange's return being typed) keeps the document typed: its items are filed by it.
        If _Ordem_Movimento = 0 Then Exit Sub
        MyBase.Gravar_Linha()
        Pesquisar_Movimento()
        Nova_Linha()
    End Sub

    ''' <summary>
    ''' Writes, under the movement just written, the document kept as typed while it had no key (the exchange's return, whose
    ''' items were filed by it); it stays the one shown, so the return is written with it once.
    ''' </summary>
    Public Sub Gravar_Documento_Digitado(Ordem_Movimento As Integer)
        If _Ordem_Movimento <> 0 OrElse Ordem_Movimento = 0 OrElse Vazio(Linha) Then Exit Sub
        _Ordem_Movimento = Ordem_Movimento
        Linha.Ordem_Movimento = Ordem_Movimento
        MyBase.Gravar_Linha()
    End Sub

    ''' <summary>Writes the document being typed when the screen is confirmed with one filled in.</summary>
    Public Sub Gravar_Ultima_Linha()
        If Linha Is Nothing OrElse (Linha_Nova AndAlso Vazio(Linha)) Then Exit Sub
        Gravar_Linha(True)
    End Sub

    ''' <summary>Deletes the documents given from the movement's references.</summary>
    Public Sub Remover_Notas(Notas As IEnumerable(Of View_Movimento_Documentos_Fiscais_Referenciados_V103))
        Dim Chaves = Notas.Select(Function(N) N.Ordem).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Conjunto = Contexto.Set(Of View_Movimento_Documentos_Fiscais_Referenciados_V103)()
            Conjunto.RemoveRange(Conjunto.Where(Function(D) Chaves.Contains(D.Ordem)).ToList())
            Contexto.SaveChanges()
        End Using
        Pesquisar_Movimento()
    End Sub

    ''' <summary>Deletes every document the movement references.</summary>
    Public Sub Remover_Todas_Notas()
        Remover_Notas(Lista.OfType(Of View_Movimento_Documentos_Fiscais_Referenciados_V103)().ToList())
    End Sub

    ''' <summary>
    ''' Fills the document being typed with the authorised NF-e (or NFC-e) of the movement found: its key, model,
    ''' series, number and date; an entry's document is marked E, an exit's S.
    ''' </summary>
    Public Sub Preenche_Documento_Fiscal_Atraves_Saida(Movimento As View_Movimento_Pesquisa)
        Dim Ordem_Movimento_Ref = If(Movimento.Ordem_Movimento <> 0, Movimento.Ordem_Movimento, Movimento.Ordem)
        Dim Nota As Movimento_Documentos_Fiscais
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Nota = Contexto.Set(Of Movimento_Documentos_Fiscais)().
                        Where(Function(D) D.Ordem_Movimento = Ordem_Movimento_Ref AndAlso (D.Modelo = "55" OrElse D.Modelo = "65") AndAlso
                                          D.Chave_Acesso IsNot Nothing AndAlso D.Protocolo_Autorizacao IsNot Nothing AndAlso Not D.Documento_Cancelado).
                        OrderByDescending(Function(D) D.Ordem).FirstOrDefault()
        End Using
        Preencher(Linha, Nota, Movimento.Entrada_Saida)
    End Sub

    Public Shared Sub Preencher(D As View_Movimento_Documentos_Fiscais_Referenciados_V103, Nota As Movimento_Documentos_Fiscais, Tipo_Operacao As String)
        If Nota Is Nothing OrElse String.IsNullOrWhiteSpace(Nota.Chave_Acesso) OrElse String.IsNullOrWhiteSpace(Nota.Protocolo_Autorizacao) Then
            Throw New Campo_Incorreto("NF-e não Autorizada", "A movimentação escolhida não tem NF-e autorizada.")
        End If
        D.Tipo_Nota = Tipo_NFe
        D.Tipo_Documento = If(String.IsNullOrEmpty(Tipo_Operacao), "", Tipo_Operacao.Substring(0, 1).ToUpper())
        D.Chave_Acesso = Nota.Chave_Acesso
        D.Modelo = Nota.Modelo
        D.Serie = Nota.Serie
        D.Numero_Documento = CInt(Val(Nota.Numero))
        D.Data_Emissao = Nota.Data_Emissao
    End Sub

End Class
