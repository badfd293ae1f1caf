Imports System.IO
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The export of the XML of the authorised NF-e / NFC-e of a period to a folder (for the accountant): the notes of
''' exits or of entries within the filters (branch, customer, dates, numbers) are searched, and the XML of each one
''' (with the cancellation event when cancelled) is written into Caminho; Terminou_Exportacao gives how many.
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

    ''' <summary>Searches the notes of the filters and writes their XML into the folder; raises Terminou_Exportacao.</summary>
    Public Overloads Sub Executa_Pesquisa()
        If String.IsNullOrWhiteSpace(Controlador_Filtro.Caminho) OrElse Not Directory.Exists(Controlador_Filtro.Caminho) Then
            Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Caminho", "Informe uma pasta existente para gravar os arquivos.")
        End If
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, True, True)
        Dim Quantidade As Integer = Exportar(Lista.OfType(Of View_Movimento_Resumo_NFe)(), Controlador_Filtro.Caminho)
        RaiseEvent Terminou_Exportacao(Quantidade)
    End Sub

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
