Imports System.IO
Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The export of the XML of the authorised NF-e / NFC-e of a period to a folder (for the accountant): the notes of
''' exits or of entries within the filters (branch, customer, dates, numbers) are searched, and the XML of each one
''' (with the cancellation event when cancelled) is written into Caminho; Terminou_Exportacao gives how many. With
''' "Recebidas" the notes are those received and downloaded (NFe_Destinadas_Notas).
''' </summary>
Public Class Classe_Movimento_NFe_Exportar_XML
    Inherits S9Classe_Dados(Of View_Movimento_Resumo_NFe)

    Public Event Terminou_Exportacao(Qtde As Integer)

    Private ReadOnly _Modelo As String
    Private _Controlador_Filtro As Filtro_Exportacao

    Public Sub New(Identificacao_Documento As Identificacao_Documento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Modelo = Classe_NFe_Contingencia.Modelo_Documento(Identificacao_Documento)
    End Sub

    Public ReadOnly Property Controlador_Filtro As Filtro_Exportacao
        Get
            If _Controlador_Filtro Is Nothing Then _Controlador_Filtro = New Filtro_Exportacao(Conexao)
            Return _Controlador_Filtro
        End Get
    End Property

    ''' <summary>An option of the screen's lists: its value and text.</summary>
    Public Class Opcao
        Public Property Valor As Object
        Public Property Descricao As String
    End Class

    ''' <summary>The filters of the export and the destination folder.</summary>
    Public Class Filtro_Exportacao
        Inherits JaltaRio_Classe_Dados.BindableBase

        Public Sub New(Conexao As String)
            Detalhe_Cli_For = New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")
            Detalhe_Filial = New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
        End Sub

        ''' <summary>"S" notes of exits, "E" of entries.</summary>
        Public Property Tipo_Movimento As String = "S"
        ''' <summary>0 the notes the branch issued, 1 those it received.</summary>
        Public Property Tipo_Emissao_Nota As Integer
        Public Property Data_Emissao_Inicial As Date?
        Public Property Data_Emissao_Final As Date?
        Public Property Nota_Inicial As Integer
        Public Property Nota_Final As Integer
        Public Property Caminho As String = ""
        Public Property Detalhe_Cli_For As Detalhes_Sub_Tabela(Of Cli_For)
        Public Property Detalhe_Filial As Detalhes_Sub_Tabela(Of Filiais)

        Public ReadOnly Property Lista_Tipo_Movimento_Combo As List(Of Opcao)
            Get
                Return New List(Of Opcao) From {New Opcao With {.Valor = "S", .Descricao = "Saída"}, New Opcao With {.Valor = "E", .Descricao = "Entrada"}}
            End Get
        End Property

        Public ReadOnly Property Tipo_Emissao_Nota_Lista As List(Of Opcao)
            Get
                Return New List(Of Opcao) From {New Opcao With {.Valor = 0, .Descricao = "Emitidas"}, New Opcao With {.Valor = 1, .Descricao = "Recebidas"}}
            End Get
        End Property
    End Class

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim F = Controlador_Filtro
        Dim Modelo As String = _Modelo
        Dim Direcao As String = F.Tipo_Movimento
        Dim Consulta = Contexto_Pesquisa.Set(Of View_Movimento_Resumo_NFe)().Where(Function(N) N.Modelo = Modelo AndAlso N.Tipo_Movimento = Direcao AndAlso
                                                                                         (N.Situacao = "A" OrElse N.Situacao = "C"))
        If F.Data_Emissao_Inicial.HasValue Then
            Dim Inicio As Date = F.Data_Emissao_Inicial.Value.Date
            Consulta = Consulta.Where(Function(N) N.Data_Emissao >= Inicio)
        End If
        If F.Data_Emissao_Final.HasValue Then
            Dim Fim As Date = F.Data_Emissao_Final.Value.Date.AddDays(1)
            Consulta = Consulta.Where(Function(N) N.Data_Emissao < Fim)
        End If
        If F.Nota_Inicial > 0 Then
            Dim Inicial As Integer = F.Nota_Inicial
            Consulta = Consulta.Where(Function(N) N.Numero >= Inicial)
        End If
        If F.Nota_Final > 0 Then
            Dim Final As Integer = F.Nota_Final
            Consulta = Consulta.Where(Function(N) N.Numero <= Final)
        End If
        Dim Cli_For As Integer = CInt(Val(If(F.Detalhe_Cli_For.Valor_Salvar, 0)))
        If Cli_For <> 0 Then Consulta = Consulta.Where(Function(N) N.Ordem_Cli_For = Cli_For)
        Dim Filial As Integer = CInt(Val(If(F.Detalhe_Filial.Valor_Salvar, 0)))
        If Filial <> 0 Then Consulta = Consulta.Where(Function(N) N.Ordem_Filial = Filial)
        Return Consulta.OrderBy(Function(N) N.Numero)
    End Function

    ''' <summary>
    ''' Searches the notes of the filters and writes their XML into the folder; raises Terminou_Exportacao. The notes
    ''' received (Tipo_Emissao_Nota 1) are those the received NF-e screen downloaded (NFe_Destinadas_Notas). The branch,
    ''' the kind, the period and the folder are required (Campo_Obrigatorio_Branco, named as the screen marks them).
    ''' </summary>
    Public Overloads Sub Executa_Pesquisa()
        Dim F = Controlador_Filtro
        If CInt(Val(If(F.Detalhe_Filial.Valor_Salvar, 0))) = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Filial")
        If String.IsNullOrWhiteSpace(F.Tipo_Movimento) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Tipo")
        If Not F.Data_Emissao_Inicial.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Inicial")
        If Not F.Data_Emissao_Final.HasValue Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Data Final")
        If String.IsNullOrWhiteSpace(F.Caminho) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Caminho")
        If Not Directory.Exists(F.Caminho) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Caminho", "Informe uma pasta existente para gravar os arquivos.")
        End If
        Dim Quantidade As Integer
        If Controlador_Filtro.Tipo_Emissao_Nota = 1 Then
            Quantidade = Exportar_Recebidas_Filtro()
        Else
            Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True)
            Quantidade = Exportar(Lista.OfType(Of View_Movimento_Resumo_NFe)(), Controlador_Filtro.Caminho)
        End If
        RaiseEvent Terminou_Exportacao(Quantidade)
    End Sub

    ''' <summary>The downloaded received notes, the issuer (customer / supplier) and addressee (branch) of the filters.</summary>
    Private Function Exportar_Recebidas_Filtro() As Integer
        Dim F = Controlador_Filtro
        Dim Cli_For As Integer = CInt(Val(If(F.Detalhe_Cli_For.Valor_Salvar, 0)))
        Dim Filial As Integer = CInt(Val(If(F.Detalhe_Filial.Valor_Salvar, 0)))
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Emitente = Contexto.Set(Of Cli_For)().Where(Function(C) C.Ordem = Cli_For).Select(Function(C) New With {C.CNPJ, C.CPF}).FirstOrDefault()
            Dim Destinatario = Contexto.Set(Of Filiais)().Where(Function(C) C.Ordem = Filial).Select(Function(C) C.CNPJ).FirstOrDefault()
            Dim Notas = Contexto.Set(Of NFe_Destinadas_Notas)().AsNoTracking().Where(Function(N) N.Tem_NFe).ToList()
            Return Exportar_Recebidas(Notas, F.Caminho, _Modelo, F, If(Emitente Is Nothing, "", If(String.IsNullOrWhiteSpace(Emitente.CNPJ), Emitente.CPF, Emitente.CNPJ)), Destinatario)
        End Using
    End Function

    ''' <summary>
    ''' Writes the XML of each downloaded received note ("chave-procNFe.xml", as it came) that is of the model, kind
    ''' (the note's tpNF: 1 exit, 0 entry), issue dates and numbers of the filter, issued by Emitente and addressed to
    ''' Destinatario (CNPJ or CPF; empty: any). Returns how many files were written.
    ''' </summary>
    Public Shared Function Exportar_Recebidas(Notas As IEnumerable(Of NFe_Destinadas_Notas), Pasta As String, Modelo As String, F As Filtro_Exportacao, Emitente As String, Destinatario As String) As Integer
        Dim N As XNamespace = Classe_Movimento_NFe.Namespace_NFe
        Dim Documento_Emitente = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Emitente)
        Dim Documento_Destinatario = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(Destinatario)
        Dim Quantidade As Integer = 0
        For Each Nota In Notas.Where(Function(D) Not String.IsNullOrEmpty(D.NFe_Zip))
            Dim Texto = Classe_NFe_Destinadas_Notas.Descompactar(Nota.NFe_Zip)
            Dim XML = XDocument.Parse(Texto)
            Dim Valor = Function(Pai As String, Nome As String) If(XML.Descendants(N + Pai).Elements(N + Nome).Select(Function(E) E.Value).FirstOrDefault(), "")
            Dim Emissao As Date
            Dim Data_Lida = Date.TryParse(Left(Valor("ide", "dhEmi") & Valor("ide", "dEmi"), 10), Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, Emissao)
            Dim Numero = CInt(Val(Valor("ide", "nNF")))
            If Valor("ide", "mod") <> Modelo Then Continue For
            If Valor("ide", "tpNF") <> If(F.Tipo_Movimento = "E", "0", "1") Then Continue For
            If F.Data_Emissao_Inicial.HasValue AndAlso (Not Data_Lida OrElse Emissao < F.Data_Emissao_Inicial.Value.Date) Then Continue For
            If F.Data_Emissao_Final.HasValue AndAlso (Not Data_Lida OrElse Emissao > F.Data_Emissao_Final.Value.Date) Then Continue For
            If F.Nota_Inicial > 0 AndAlso Numero < F.Nota_Inicial Then Continue For
            If F.Nota_Final > 0 AndAlso Numero > F.Nota_Final Then Continue For
            If Documento_Emitente <> "" AndAlso Documento_Emitente <> Valor("emit", "CNPJ") & Valor("emit", "CPF") Then Continue For
            If Documento_Destinatario <> "" AndAlso Documento_Destinatario <> Valor("dest", "CNPJ") & Valor("dest", "CPF") Then Continue For
            File.WriteAllText(Path.Combine(Pasta, Nota.Chave_NFe & "-procNFe.xml"), Texto, Text.Encoding.UTF8)
            Quantidade += 1
        Next
        Return Quantidade
    End Function

    ''' <summary>
    ''' Writes the XML of each note ("chave-procNFe.xml", the note with its protocol when it has one, and
    ''' "chave-procEventoNFe.xml" for a cancelled note's event) into
    ''' Pasta; notes without XML are skipped. Returns how many files were written.
    ''' </summary>
    Public Shared Function Exportar(Notas As IEnumerable(Of View_Movimento_Resumo_NFe), Pasta As String) As Integer
        Dim Quantidade As Integer = 0
        For Each Nota In Notas
            If Not String.IsNullOrEmpty(Nota.XML_NFe) Then
                File.WriteAllText(Path.Combine(Pasta, Nota.Chave_Acesso & "-procNFe.xml"), Classe_Movimento_NFe.Montar_nfeProc(Nota), Text.Encoding.UTF8)
                Quantidade += 1
            End If
            If Nota.Situacao = "C" AndAlso Not String.IsNullOrEmpty(Nota.XML_Cancelamento) Then
                File.WriteAllText(Path.Combine(Pasta, Nota.Chave_Acesso & "-procEventoNFe.xml"), Nota.XML_Cancelamento, Text.Encoding.UTF8)
                Quantidade += 1
            End If
        Next
        Return Quantidade
    End Function

End Class
