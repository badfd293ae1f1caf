Imports System.Collections.ObjectModel
Imports System.Linq.Expressions
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The approximate tax burden of the products and services (Lei 12.741/2012; screens Tela_Atualizar_Carga_Tributaria and
''' Tela_Atualizar_Nova_Carga_Tributaria). The table of rates (Carga_Tributaria) is imported from an XML file with one
''' element per code: &lt;Item Codigo="..." Tipo="NCM|NBS" UF="..." Nacional="..." Importado="..." Estadual="..."
''' Municipal="..."/&gt; (rates in %, with a point; UF only in a file of the states' rates). Atualizar_NCM gives each
''' product the rates of its NCM (a service those of its NBS) in the state of the current branch, else those for every
''' state; the lists Lista_Corrigir_NCM / _NBS hold the products without a code, whose codes Aplicar_Alteracoes writes.
''' </summary>
Public Class Classe_Carga_Tributaria
    Inherits BindableBase

    ''' <summary>
    ''' The update options whose lists the screen does not export; its options list (Tag 1: the services' NBS, 2: the
    ''' products' NCM) offers neither.
    ''' </summary>
    Public Enum Opcoes
        Atualizar_Servicos = 3
        Atualizar_Produtos = 4
    End Enum

    Public Const Tipo_NCM As String = "NCM"
    Public Const Tipo_NBS As String = "NBS"

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Lista_Corrigir_NCM As New ObservableCollection(Of Prod_Serv_NCMDetalhe)
    Public ReadOnly Property Lista_Corrigir_NBS As New ObservableCollection(Of Prod_Serv_NCMDetalhe)

    Private _Mensagem As String = ""
    ''' <summary>What the last update did, or why it failed.</summary>
    Public Property Mensagem As String
        Get
            Return _Mensagem
        End Get
        Set(value As String)
            SetProperty(_Mensagem, value)
        End Set
    End Property

#Region "Arquivo"
    ''' <summary>The rates of the XML file (one element per code); a file of another layout is refused.</summary>
    Public Shared Function Ler_Arquivo(Caminho As String) As List(Of Carga_Tributaria)
        If String.IsNullOrWhiteSpace(Caminho) Then Throw New Campo_Obrigatorio_Branco("Arquivo", "Informe o arquivo das cargas tributárias.")
        If Not IO.File.Exists(Caminho) Then Throw New Campo_Incorreto("Arquivo", "O arquivo " & Caminho & " não foi encontrado.")
        Dim Cultura = Globalization.CultureInfo.InvariantCulture
        Dim Taxa = Function(Elemento As XElement, Nome As String) Decimal.Parse(If(CStr(Elemento.Attribute(Nome)), "0"), Cultura)
        Try
            Return XDocument.Load(Caminho).Root.Elements().Select(Function(E) New Carga_Tributaria With {
                .Codigo = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(CStr(E.Attribute("Codigo"))), .Tipo = If(CStr(E.Attribute("Tipo")), Tipo_NCM).Trim().ToUpperInvariant(),
                .UF = If(CStr(E.Attribute("UF")), "").Trim().ToUpperInvariant(), .Aliquota_Nacional = Taxa(E, "Nacional"), .Aliquota_Importado = Taxa(E, "Importado"),
                .Aliquota_Estadual = Taxa(E, "Estadual"), .Aliquota_Municipal = Taxa(E, "Municipal")}).Where(Function(C) C.Codigo <> "").ToList()
        Catch ex As Exception When TypeOf ex Is Xml.XmlException OrElse TypeOf ex Is FormatException
            Throw New Campo_Incorreto("Arquivo", "O arquivo não é uma tabela de cargas tributárias: " & ex.Message)
        End Try
    End Function

    ''' <summary>Keeps the rates of the file: a code (of the same table and state) already kept takes the new rates. Returns how many.</summary>
    Public Shared Function Importar_Arquivo(Caminho As String) As Integer
        Dim Lidas = Ler_Arquivo(Caminho)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Gravadas = Contexto.Set(Of Carga_Tributaria)().ToList().ToDictionary(Function(C) Chave(C))
            For Each Lida In Lidas
                Dim Gravada As Carga_Tributaria = Nothing
                If Gravadas.TryGetValue(Chave(Lida), Gravada) Then
                    Gravada.Aliquota_Nacional = Lida.Aliquota_Nacional
                    Gravada.Aliquota_Importado = Lida.Aliquota_Importado
                    Gravada.Aliquota_Estadual = Lida.Aliquota_Estadual
                    Gravada.Aliquota_Municipal = Lida.Aliquota_Municipal
                Else
                    Contexto.Set(Of Carga_Tributaria)().Add(Lida)
                    Gravadas(Chave(Lida)) = Lida
                End If
            Next
            Contexto.SaveChanges()
        End Using
        Return Lidas.Count
    End Function

    Private Shared Function Chave(Carga As Carga_Tributaria) As String
        Return Carga.Tipo & "|" & Carga.Codigo & "|" & If(Carga.UF, "")
    End Function
#End Region

#Region "Atualização dos produtos"
    ''' <summary>
    ''' Gives each product the rates of its code (NCM; NBS for a service: Codigos_NCM / Codigos_NBS by key) in the state UF,
    ''' else those for every state; a product whose code has no rates keeps its own. Returns how many took rates.
    ''' </summary>
    Public Shared Function Aplicar_Cargas(Produtos As IEnumerable(Of Prod_Serv), Codigos_NCM As IDictionary(Of Integer, String), Codigos_NBS As IDictionary(Of Integer, String),
                                          Cargas As IEnumerable(Of Carga_Tributaria), UF As String) As Integer
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Dim Estado = If(UF, "").Trim().ToUpperInvariant()
        Dim Por_Chave = Cargas.GroupBy(Function(C) Chave(C)).ToDictionary(Function(G) G.Key, Function(G) G.First())
        Dim Aplicados = 0
        For Each Produto In Produtos
            Dim E_Servico = Produto.Tipo = Servico
            Dim Codigo As String = Nothing
            If Not If(E_Servico, Codigos_NBS, Codigos_NCM).TryGetValue(If(E_Servico, Produto.Ordem_NBS, Produto.Ordem_NCM), Codigo) Then Continue For
            Dim Modelo As New Carga_Tributaria With {.Tipo = If(E_Servico, Tipo_NBS, Tipo_NCM), .Codigo = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Codigo), .UF = Estado}
            Dim Carga As Carga_Tributaria = Nothing
            If Not Por_Chave.TryGetValue(Chave(Modelo), Carga) Then
                Modelo.UF = ""
                If Not Por_Chave.TryGetValue(Chave(Modelo), Carga) Then Continue For
            End If
            Produto.Carga_Tributaria_Nacional = Carga.Aliquota_Nacional
            Produto.Carga_Tributaria_Importado = Carga.Aliquota_Importado
            Produto.Carga_Tributaria_Estadual = Carga.Aliquota_Estadual
            Produto.Carga_Tributaria_Municipal = Carga.Aliquota_Municipal
            Aplicados += 1
        Next
        Return Aplicados
    End Function

    ''' <summary>Gives the products and services the rates of their codes (Aplicar_Cargas) in the current branch's state.</summary>
    Public Sub Atualizar_NCM()
        Dim UF = If(Ambiente.Filial_Atual.Instancia Is Nothing, "", CStr(Ambiente.Filial_Atual.Instancia.UF))
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Aplicados = Aplicar_Cargas(Contexto.Set(Of Prod_Serv)().ToList(),
                                           Contexto.Set(Of NCM)().AsNoTracking().ToDictionary(Function(N) N.Ordem, Function(N) N.Codigo),
                                           Contexto.Set(Of NBS)().AsNoTracking().ToDictionary(Function(N) N.Ordem, Function(N) N.Codigo),
                                           Contexto.Set(Of Carga_Tributaria)().AsNoTracking().ToList(), UF)
            Contexto.SaveChanges()
            Mensagem = Aplicados & " produtos e serviços tiveram a carga tributária atualizada."
        End Using
    End Sub

    ''' <summary>Lists the products (not services) without NCM, to be given one.</summary>
    Public Sub Pega_Produtos_sem_NCM()
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Listar_Sem_Codigo(Lista_Corrigir_NCM, Function(P) P.Tipo <> Servico AndAlso P.Ordem_NCM = 0)
    End Sub

    ''' <summary>Lists the services without NBS, to be given one.</summary>
    Public Sub Pega_Produtos_sem_NBS()
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Prod_Serv.Servico))
        Listar_Sem_Codigo(Lista_Corrigir_NBS, Function(P) P.Tipo = Servico AndAlso P.Ordem_NBS = 0)
    End Sub

    ''' <summary>Adds to the list the products and services of the condition (those without their code), by name.</summary>
    Private Shared Sub Listar_Sem_Codigo(Lista As ObservableCollection(Of Prod_Serv_NCMDetalhe), Sem_Codigo As Expression(Of Func(Of Prod_Serv, Boolean)))
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Produto In Contexto.Set(Of Prod_Serv)().AsNoTracking().Where(Sem_Codigo).OrderBy(Function(P) P.Nome).ToList()
                Lista.Add(New Prod_Serv_NCMDetalhe(Produto))
            Next
        End Using
    End Sub

    ''' <summary>Writes the NCM and NBS codes chosen in the lists to their products, then updates the rates (Atualizar_NCM).</summary>
    Public Sub Aplicar_Alteracoes()
        Dim NCMs = Lista_Corrigir_NCM.Where(Function(L) Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(L.Associacao_NCM) <> 0).ToDictionary(Function(L) L.Ordem_Prod_Serv, Function(L) Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(L.Associacao_NCM))
        Dim NBSs = Lista_Corrigir_NBS.Where(Function(L) Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(L.Associacao_NBS) <> 0).ToDictionary(Function(L) L.Ordem_Prod_Serv, Function(L) Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(L.Associacao_NBS))
        Dim Ordens = NCMs.Keys.Concat(NBSs.Keys).ToList()
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            For Each Produto In Contexto.Set(Of Prod_Serv)().Where(Function(P) Ordens.Contains(P.Ordem)).ToList()
                If NCMs.ContainsKey(Produto.Ordem) Then Produto.Ordem_NCM = NCMs(Produto.Ordem)
                If NBSs.ContainsKey(Produto.Ordem) Then Produto.Ordem_NBS = NBSs(Produto.Ordem)
            Next
            Contexto.SaveChanges()
        End Using
        Atualizar_NCM()
    End Sub

    Public Sub Limpar_Propriedades()
        Lista_Corrigir_NCM.Clear()
        Lista_Corrigir_NBS.Clear()
        Mensagem = ""
    End Sub
#End Region

#Region "Nova carga tributária (por estado)"
    ''' <summary>Refuses the update by state while an active branch has no state.</summary>
    Public Sub Verifica_Filiais_Estados()
        Dim Sem_Estado As List(Of String)
        Using Contexto = S9DbContext.Conectar(Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Sem_Estado = Contexto.Set(Of Filiais)().AsNoTracking().Where(Function(F) Not F.Inativo AndAlso (F.UF Is Nothing OrElse F.UF = "")).Select(Function(F) F.Nome).ToList()
        End Using
        If Sem_Estado.Count > 0 Then Throw New Campo_Incorreto("Filiais", "Informe o estado das filiais: " & String.Join(", ", Sem_Estado) & ".")
    End Sub

    ''' <summary>Imports the states' rates of the file (Importar_Arquivo), away from the screen's thread.</summary>
    Public Function Importar_Arquivo_Carga_Tributaria_Estados3(Caminho As String) As Task
        Return Task.Run(Sub()
                            Dim Qtde = Importar_Arquivo(Caminho)
                            Mensagem = Qtde & " cargas tributárias importadas."
                        End Sub)
    End Function

    ''' <summary>Updates the products' rates (Atualizar_NCM), away from the screen's thread.</summary>
    Public Function Atualizar_Carga_Tributaria_Produtos_Estados() As Task
        Return Task.Run(AddressOf Atualizar_NCM)
    End Function
#End Region

End Class
