Imports System.Xml.Linq
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The query of the notes addressed to the branch of the older received NF-e screen (table NFe_Destinadas, its query
''' tab): Buscar_Tudo asks the SEFAZ distribution for new documents at most once per interval (through
''' Classe_NFe_Destinadas_Notas, which keeps them) and lists the notes received, one row each with its series, number,
''' issuer and state; Consultas.Manifestacao asks the SEFAZ about the row chosen (Item_Selecionado) and keeps the XML
''' sent and received on it. The environment, layout version, rows and time of the last search are shown under the list.
''' </summary>
Public Class Classe_NFe_Destinadas
    Inherits S9Classe_Dados(Of NFe_Destinadas)

    Private Shared _Ultima_Consulta As Date = Date.MinValue

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        Consultas = New Classe_NFe_Destinadas_Consultas(Me)
    End Sub

    Public ReadOnly Property Consultas As Classe_NFe_Destinadas_Consultas

    Private _Item_Selecionado As NFe_Destinadas
    Public Property Item_Selecionado As NFe_Destinadas
        Get
            Return _Item_Selecionado
        End Get
        Set(value As NFe_Destinadas)
            SetProperty(_Item_Selecionado, value)
        End Set
    End Property

    Private _Ambiente_Nome As String = ""
    Private _Versao As String = ""
    Private _Qtde_Registros As String = ""
    Private _Data As String = ""

    Public Property Ambiente_Nome As String
        Get
            Return _Ambiente_Nome
        End Get
        Set(value As String)
            SetProperty(_Ambiente_Nome, value)
            Envia_Propriedade_Alterada("Mostrar_Ambiente_Nome")
        End Set
    End Property

    Public Property Versao As String
        Get
            Return _Versao
        End Get
        Set(value As String)
            SetProperty(_Versao, value)
            Envia_Propriedade_Alterada("Mostrar_Versao")
        End Set
    End Property

    Public Property Qtde_Registros As String
        Get
            Return _Qtde_Registros
        End Get
        Set(value As String)
            SetProperty(_Qtde_Registros, value)
            Envia_Propriedade_Alterada("Mostrar_Qtde_Registros")
        End Set
    End Property

    Public Property Data As String
        Get
            Return _Data
        End Get
        Set(value As String)
            SetProperty(_Data, value)
            Envia_Propriedade_Alterada("Mostrar_Data")
        End Set
    End Property

    Public ReadOnly Property Mostrar_Ambiente_Nome As Boolean
        Get
            Return Ambiente_Nome <> ""
        End Get
    End Property

    Public ReadOnly Property Mostrar_Versao As Boolean
        Get
            Return Versao <> ""
        End Get
    End Property

    Public ReadOnly Property Mostrar_Qtde_Registros As Boolean
        Get
            Return Qtde_Registros <> ""
        End Get
    End Property

    Public ReadOnly Property Mostrar_Data As Boolean
        Get
            Return Data <> ""
        End Get
    End Property

    ''' <summary>
    ''' Asks the SEFAZ for the documents addressed to the branch when it was not asked within Intervalo, and lists the
    ''' notes received; the SEFAZ's refusal or failure is the message returned, and the notes already kept are listed.
    ''' </summary>
    Public Async Function Buscar_Tudo(Intervalo As TimeSpan) As Task(Of Retorno_SEFAZ)
        Dim Retorno As New Retorno_SEFAZ
        If Date.Now - _Ultima_Consulta >= Intervalo Then
            _Ultima_Consulta = Date.Now
            Retorno.Mensagens.Add(Await New Classe_NFe_Destinadas_Notas().Consultar_Sefaz())
        End If
        Try
            Dim Linhas = Await Task.Run(Function() Ler_Notas())
            Inicia_Lista_Nao_Editavel(Linhas)
            Dim Filial = Ambiente.Filial_Atual.Instancia
            Ambiente_Nome = If(Filial IsNot Nothing AndAlso CBool(Filial.NFe_Producao), "Ambiente: Produção", "Ambiente: Homologação")
            Versao = "Versão: 1.01"
            Qtde_Registros = "Registros: " & Linhas.Count
            Data = "Consulta: " & Date.Now.ToString("dd/MM/yyyy HH:mm")
        Catch ex As Exception
            Retorno.Mensagens.Add(ex.Message)
        End Try
        Return Retorno
    End Function

    ''' <summary>Makes a row for each note received not yet listed (by its key), fills them from the note and reads them.</summary>
    Private Function Ler_Notas() As List(Of NFe_Destinadas)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Linhas = Contexto.Set(Of NFe_Destinadas)().ToList()
            For Each Nota In Contexto.Set(Of NFe_Destinadas_Notas)().AsNoTracking().ToList()
                Dim Chave = Nota.Chave_NFe
                Dim Linha = Linhas.FirstOrDefault(Function(L) L.Chave_de_Acesso = Chave)
                If Linha Is Nothing Then
                    Linha = New NFe_Destinadas With {.Chave_de_Acesso = Chave}
                    Contexto.Set(Of NFe_Destinadas)().Add(Linha)
                    Linhas.Add(Linha)
                End If
                Linha.Serie = Nota.Serie
                Linha.N_NFe = Nota.Numero
                Linha.Data_Mov = Nota.Data_Emissao_ISTR
                Linha.CPF_CNPJ = Nota.ID_Terceiro
                Linha.Razao_Social = Nota.Nome_Terceiro
                Linha.Estado = Nota.Abreviacao_Estado_Terceiro
                If String.IsNullOrEmpty(Linha.Status) Then Linha.Status = Nota.Descricao_Situacao_NFe
            Next
            Contexto.SaveChanges()
            Return Linhas.OrderByDescending(Function(L) L.Data_Mov).ThenByDescending(Function(L) L.Ordem).ToList()
        End Using
    End Function

    ''' <summary>Keeps on the row the query sent and the SEFAZ's answer with the status it gives.</summary>
    Friend Sub Gravar_Consulta(Linha As NFe_Destinadas, Envio As String, Retorno As String, Status As String, Autorizacao As Date?)
        Linha.Xml_Envio = Envio
        Linha.Xml_Retorno = Retorno
        Linha.Status = Status
        If Autorizacao.HasValue Then Linha.Data_de_Autorizacao = Autorizacao
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Contexto.Set(Of NFe_Destinadas)().Attach(Linha)
            Contexto.Entry(Linha).State = Entity.EntityState.Modified
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
