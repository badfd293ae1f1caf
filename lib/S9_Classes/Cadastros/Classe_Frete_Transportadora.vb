Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' Controller of the carriers register (table Frete, Tipo_Transporte "T"): the search, the row with
''' its prices per state (one per state, Frete_Estado), the company data of the carrier
''' (Controlador_Transportadora), its country (Pais), those authorised to download the NF-e XML,
''' the register's settings (required fields, CNPJ checks) and copying another carrier.
''' </summary>
Public Class Classe_Frete_Transportadora
    Inherits Classe_Frete

    ''' <summary>Raised when Acha1 has read a carrier.</summary>
    Public Event Classe_Frete_Transportadora_Pesquisa_Concluida(sender As Object, e As JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs)

    ''' <summary>A state of the prices of a carrier: the one read (Cod_Estado), and for a copy the code the new carrier takes and the state to leave out.</summary>
    Public Class Classe_Estados_Inserir_Load
        Public Property Cod_Frete_Transportadora As Long
        Public Property Cod_Estado_Excluir As Integer = -1
        Public Property Cod_Estado As Integer
    End Class

    Private _Copia_Pendente As Frete
    Private _Copia_Transportadora As Frete_Transportadora

    ''' <summary>Usar_Filtro_Gravado: the search starts from the user's stored filters (else from the defaults).</summary>
    Public Sub New(Optional Usar_Filtro_Gravado As Boolean = True)
        MyBase.New("Busca_Transportadoras", Usar_Filtro_Gravado)
    End Sub

    Public Overrides ReadOnly Property Tipo_Transporte As String
        Get
            Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipo_Transporte.Transportadora))
        End Get
    End Property

#Region "Controladores"
    Private _Controlador_Transportadora As Classe_Transportadora
    Private _Controlador_Configuracoes As Classe_Frete_Transportadora_Configuracoes
    Private _Controlador_Documentos_Autorizados_XML As Classe_Documentos_Autorizados_XML
    Private _Pais As Detalhes_Sub_Tabela(Of Paises)

    ''' <summary>The company data of the carrier.</summary>
    Public ReadOnly Property Controlador_Transportadora As Classe_Transportadora
        Get
            If _Controlador_Transportadora Is Nothing Then _Controlador_Transportadora = New Classe_Transportadora
            Return _Controlador_Transportadora
        End Get
    End Property

    ''' <summary>The settings of the register (read on first use).</summary>
    Public ReadOnly Property Controlador_Configuracoes As Classe_Frete_Transportadora_Configuracoes
        Get
            If _Controlador_Configuracoes Is Nothing Then _Controlador_Configuracoes = New Classe_Frete_Transportadora_Configuracoes
            Return _Controlador_Configuracoes
        End Get
    End Property

    ''' <summary>Those authorised to download the NF-e XML of the carrier.</summary>
    Public ReadOnly Property Controlador_Documentos_Autorizados_XML As Classe_Documentos_Autorizados_XML
        Get
            If _Controlador_Documentos_Autorizados_XML Is Nothing Then _Controlador_Documentos_Autorizados_XML = New Classe_Documentos_Autorizados_XML("T")
            Return _Controlador_Documentos_Autorizados_XML
        End Get
    End Property

    ''' <summary>The country of the carrier (Frete_Transportadora.Ordem_Pais).</summary>
    Public ReadOnly Property Pais As Detalhes_Sub_Tabela(Of Paises)
        Get
            If _Pais Is Nothing Then _Pais = New Detalhes_Sub_Tabela(Of Paises)(Conexao, "Codigo", "Nome", "Ordem")
            Return _Pais
        End Get
    End Property

    ''' <summary>The states of the row that Acha1 added because the stored carrier had no prices for them.</summary>
    Public ReadOnly Property Estados_Inserir As New List(Of Classe_Estados_Inserir_Load)
#End Region

#Region "Pesquisa"
    Protected Overrides Function Linhas_Pesquisa(Contexto_Pesquisa As S9DbContext, Fretes As List(Of Frete)) As IEnumerable
        Dim Ordens = Fretes.Select(Function(F) F.Ordem).ToList()
        Dim Dados = Contexto_Pesquisa.Set(Of Frete_Transportadora)().AsNoTracking().Where(Function(T) Ordens.Contains(T.Ordem_Frete)).ToList()
        Dim Estado = Controlador_Frete_Filtro.Estado
        Dim Linhas As New List(Of Frete_Transportadora_Busca)
        For Each F In Fretes
            Dim T = Dados.FirstOrDefault(Function(D) D.Ordem_Frete = F.Ordem)
            If Not String.IsNullOrEmpty(Estado) AndAlso (T Is Nothing OrElse T.Estado <> Estado) Then Continue For
            Linhas.Add(New Frete_Transportadora_Busca With {.Ordem = F.Ordem, .Codigo = F.Codigo, .Nome = F.Nome, .Inativo = F.Inativo,
                       .CNPJ = If(T Is Nothing, "", T.CNPJ), .Cidade = If(T Is Nothing, "", T.Cidade), .Estado = If(T Is Nothing, "", T.Estado)})
        Next
        Return Linhas
    End Function
#End Region

#Region "Linha"
    ''' <summary>
    ''' A new carrier with prices per item in every state, or, after Carrega_Transportadora_Posterior,
    ''' a copy of that carrier (prices and company data) to be saved as a new one.
    ''' </summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Estados_Inserir.Clear()
        If _Copia_Pendente Is Nothing Then
            For Each UF In Estados_Brasil
                Linha.Frete_Estado.Add(New Frete_Estado With {.Estado = UF, .Tipo_Calculo = "I"})
            Next
            Controlador_Transportadora.Nova_Linha()
            Pais.Valor_Salvar = Nothing
        Else
            Linha.Nome = _Copia_Pendente.Nome
            For Each Origem In _Copia_Pendente.Frete_Estado
                Linha.Frete_Estado.Add(Copia_Estado(Origem))
            Next
            Controlador_Transportadora.Nova_Linha()
            JaltaRio_Funcoes.Objetos.Transfere_Dados(_Copia_Transportadora, Controlador_Transportadora.Linha, {"Ordem", "Ordem_Frete", "Ordem_Cli_For"})
            Pais.Valor_Salvar = If(_Copia_Transportadora.Ordem_Pais = 0, Nothing, CObj(_Copia_Transportadora.Ordem_Pais))
            _Copia_Pendente = Nothing
            _Copia_Transportadora = Nothing
        End If
        Controlador_Documentos_Autorizados_XML.Pesquisar(0, True)
        Envia_Linha_Alterada()
    End Sub

    ''' <summary>A new state with the prices and weight ranges of Origem.</summary>
    Public Shared Function Copia_Estado(Origem As Frete_Estado) As Frete_Estado
        Dim Estado As New Frete_Estado With {.Estado = Origem.Estado, .Capital = Origem.Capital, .Tipo_Calculo = Origem.Tipo_Calculo,
            .Capital_Item_Primeiro = Origem.Capital_Item_Primeiro, .Capital_Item_Adicional = Origem.Capital_Item_Adicional,
            .Interior_Item_Primeiro = Origem.Interior_Item_Primeiro, .Interior_Item_Adicional = Origem.Interior_Item_Adicional,
            .Capital_Encomenda = Origem.Capital_Encomenda, .Interior_Encomenda = Origem.Interior_Encomenda}
        For Each Peso In Origem.Frete_Peso
            Estado.Frete_Peso.Add(New Frete_Peso With {.Peso_Inicial = Peso.Peso_Inicial, .Peso_Final = Peso.Peso_Final, .Valor_Primeiro = Peso.Valor_Primeiro, .Valor_Adicional = Peso.Valor_Adicional})
        Next
        Return Estado
    End Function

    ''' <summary>
    ''' Reads the carrier of code Valor (of key Valor with Usar_Ordem) with its prices, company data,
    ''' country and authorised documents; states it lacks get prices per item (listed in
    ''' Estados_Inserir). Raises Classe_Frete_Transportadora_Pesquisa_Concluida when found.
    ''' </summary>
    Public Overloads Function Acha1(Valor As Object, Optional Usar_Ordem As Boolean = False, Optional Novo_Contexto As Boolean = True) As Boolean
        If Not MyBase.Acha1(Valor, Usar_Ordem, Novo_Contexto) Then Return False
        Estados_Inserir.Clear()
        For Each UF In Estados_Brasil.Where(Function(E) Not Linha.Frete_Estado.Any(Function(F) F.Estado = E)).ToList()
            Linha.Frete_Estado.Add(New Frete_Estado With {.Estado = UF, .Tipo_Calculo = "I"})
        Next
        For Each Estado In Linha.Frete_Estado
            Estados_Inserir.Add(New Classe_Estados_Inserir_Load With {.Cod_Estado = Estado.Ordem})
        Next
        Controlador_Transportadora.Acha1_Frete(Linha.Ordem)
        Pais.Valor_Salvar = If(Controlador_Transportadora.Linha.Ordem_Pais = 0, Nothing, CObj(Controlador_Transportadora.Linha.Ordem_Pais))
        Controlador_Documentos_Autorizados_XML.Pesquisar(Linha.Ordem, True)
        Envia_Linha_Alterada()
        Dim Ultimo = Linha.Frete_Estado.FirstOrDefault(Function(E) E.Ordem <> 0 AndAlso E.Ordem = Controlador_Transportadora.Linha.Ordem_Ultimo_Estado_Editado)
        If Ultimo IsNot Nothing Then Controlador_Frete_Estado.Estado_Selecionado = Ultimo
        RaiseEvent Classe_Frete_Transportadora_Pesquisa_Concluida(Me, New JaltaRio_Classe_Dados.Pesquisa_ConcluidaEventArgs(1, Nothing, Nothing))
        Return True
    End Function

    ''' <summary>
    ''' Reads the carrier Ordem_Origem to be copied: the next Nova_Linha starts a new carrier with its
    ''' prices and company data. The list gives the code the new carrier takes (the next free one) and
    ''' the states read; it is empty when the carrier is not found.
    ''' </summary>
    Public Function Carrega_Transportadora_Posterior(Ordem_Origem As Integer) As List(Of Classe_Estados_Inserir_Load)
        Dim Resultado As New List(Of Classe_Estados_Inserir_Load)
        Dim Tipo = Tipo_Transporte
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Origem = Contexto.Set(Of Frete)().AsNoTracking().Include("Frete_Estado.Frete_Peso").FirstOrDefault(Function(F) F.Ordem = Ordem_Origem AndAlso F.Tipo_Transporte = Tipo)
            If Origem Is Nothing Then Return Resultado
            _Copia_Pendente = Origem
            _Copia_Transportadora = If(Contexto.Set(Of Frete_Transportadora)().AsNoTracking().FirstOrDefault(Function(T) T.Ordem_Frete = Ordem_Origem), New Frete_Transportadora)
            Dim Codigo = Proximo_Codigo_Livre(Contexto.Set(Of Frete)().Where(Function(F) F.Tipo_Transporte = Tipo).Select(Function(F) F.Codigo).ToList())
            For Each Estado In Origem.Frete_Estado
                Resultado.Add(New Classe_Estados_Inserir_Load With {.Cod_Frete_Transportadora = Codigo, .Cod_Estado = Estado.Ordem})
            Next
            If Resultado.Count = 0 Then Resultado.Add(New Classe_Estados_Inserir_Load With {.Cod_Frete_Transportadora = Codigo})
        End Using
        Return Resultado
    End Function

    ''' <summary>The first state priced by weight that has no weight range (Nothing when there is none).</summary>
    Public ReadOnly Property Estado_Primeiro_Precos_Vazios As Frete_Estado
        Get
            If Linha Is Nothing Then Return Nothing
            Return Primeiro_Estado_Sem_Pesos(Linha.Frete_Estado)
        End Get
    End Property

    ''' <summary>The first state (in state order) priced by weight ("P") with no weight range.</summary>
    Public Shared Function Primeiro_Estado_Sem_Pesos(Estados As IEnumerable(Of Frete_Estado)) As Frete_Estado
        Return Estados.OrderBy(Function(E) E.Estado).FirstOrDefault(Function(E) E.Tipo_Calculo = "P" AndAlso E.Frete_Peso.Count = 0)
    End Function

    ''' <summary>
    ''' Checks the row against the register's settings and writes it with its prices, company data,
    ''' country and authorised documents. Throws Campo_Obrigatorio_Branco for a required field left
    ''' blank (Pesos: a state priced by weight without ranges) and Campo_Incorreto for a wrong or
    ''' repeated CNPJ the settings do not allow.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        Dim Dados = Controlador_Transportadora.Linha
        Dim Config = Controlador_Configuracoes
        Dim Obrigatorios As New List(Of Tuple(Of String, String)) From {
            Tuple.Create("CNPJ", If(Dados.Fisica_Juridica = "F", Dados.CPF, Dados.CNPJ)),
            Tuple.Create("Inscr. Estadual", Dados.Ins_Estadual), Tuple.Create("Telefone", Dados.Telefone), Tuple.Create("Fax", Dados.Fax),
            Tuple.Create("CEP", Dados.CEP), Tuple.Create("Endereço", Dados.Endereco), Tuple.Create("Número", Dados.Numero),
            Tuple.Create("Complemento", Dados.Complemento), Tuple.Create("Bairro", Dados.Bairro), Tuple.Create("Estado", Dados.Estado),
            Tuple.Create("Cidade", Dados.Cidade), Tuple.Create("País", Convert.ToString(Pais.Valor_Salvar))}
        Dim Exigidos = Config.Campos_Obrigatorios()
        For Each Campo In Obrigatorios
            If Exigidos.Contains(Campo.Item1) AndAlso String.IsNullOrWhiteSpace(Campo.Item2) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco(Campo.Item1)
        Next

        Dim Documento = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Dados.Fisica_Juridica = "F", Dados.CPF, Dados.CNPJ))
        If Documento <> "" Then
            If Not Config.Permite_CNPJ_Errado AndAlso Not Classe_Documentos_Autorizados_XML.Documento_Valido(Documento) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("CNPJ", "O CNPJ/CPF digitado não é válido.")
            End If
            If Not Config.Permite_CNPJ_Repetido AndAlso Documento_Repetido(Documento) Then
                Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("CNPJ", "Este CNPJ/CPF já está cadastrado em outra transportadora.")
            End If
        End If

        If Estado_Primeiro_Precos_Vazios IsNot Nothing Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Pesos", "O estado " & Estado_Primeiro_Precos_Vazios.Estado & " é calculado por peso e não tem nenhuma faixa de peso.")
        End If

        MyBase.Gravar_Linha()

        Dados.Ordem_Frete = Linha.Ordem
        Dados.Ordem_Pais = If(Pais.Valor_Salvar Is Nothing, 0, CInt(Pais.Valor_Salvar))
        Controlador_Transportadora.Gravar_Linha()
        Controlador_Documentos_Autorizados_XML.Ordem_Origem = Linha.Ordem
    End Sub

    ''' <summary>Whether another carrier has the CNPJ/CPF (digits only).</summary>
    Private Function Documento_Repetido(Digitos As String) As Boolean
        Dim Ordem_Atual = Linha.Ordem
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outros = Contexto.Set(Of Frete_Transportadora)().AsNoTracking().Where(Function(T) T.Ordem_Frete <> Ordem_Atual).Select(Function(T) If(T.Fisica_Juridica = "F", T.CPF, T.CNPJ)).ToList()
            Return Outros.Any(Function(D) JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(D) = Digitos)
        End Using
    End Function

    ''' <summary>Deletes the carrier with its prices, company data and authorised documents.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem = If(Linha Is Nothing, 0, Linha.Ordem)
        MyBase.Apagar_Linha()
        If Ordem = 0 Then Exit Sub
        If Controlador_Transportadora.Linha IsNot Nothing AndAlso Controlador_Transportadora.Linha.Ordem <> 0 Then Controlador_Transportadora.Apagar_Linha()
        Controlador_Documentos_Autorizados_XML.Pesquisar(Ordem, True)
        Controlador_Documentos_Autorizados_XML.Lista.Clear()
        Controlador_Documentos_Autorizados_XML.Gravar_Lista_Sync()
    End Sub
#End Region

End Class
