Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados

''' <summary>
''' The addresses of the SEFAZ web services of the NF-e or NFC-e of the branch's state and issuing mode (table
''' NFe_WebServices, one row per service): the screen edits one address per service and writes them all; the
''' addresses written become the ones the sending uses (Endereco).
''' </summary>
Public Class Classe_NFe_WebServices
    Inherits S9Classe_Dados(Of NFe_WebServices)

    ''' <summary>The list was written: Erro when it failed, and how many addresses changed.</summary>
    Public Shadows Event Gravar_Lista_Concluido(sender As Object, Erro As Exception, Quantidade_Alteracoes As Integer)

    ''' <summary>The addresses in use by model, issuing mode and service; _Modelos_Lidos holds the models and modes read.</summary>
    Private Shared ReadOnly _Enderecos As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
    Private Shared ReadOnly _Modelos_Lidos As New HashSet(Of String)

    Private ReadOnly _UF As String
    Private ReadOnly _Modelo As String
    Private ReadOnly _Tipo_Emissao As Integer

    ''' <summary>The addresses of the branch's state for the issuing mode Tipo_Emissao (tpEmis) of the document.</summary>
    Public Sub New(Tipo_Emissao As Object, Identificacao_Documento As Identificacao_Documento)
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
        _Tipo_Emissao = CInt(Val(If(Tipo_Emissao, 1)))
        If _Tipo_Emissao = 0 Then _Tipo_Emissao = 1
        _Modelo = Classe_NFe_Contingencia.Modelo_Documento(Identificacao_Documento)
        Dim Filial = Ambiente.Filial_Atual.Instancia
        _UF = If(Filial Is Nothing, "", CStr(Filial.UF))
        Dim UF As String = _UF, Modelo As String = _Modelo, Tipo As Integer = _Tipo_Emissao
        Executa_Pesquisa(Contexto_Lista.Set(Of NFe_WebServices)().Where(Function(W) W.UF = UF AndAlso W.Modelo = Modelo AndAlso W.Tipo_Emissao = Tipo).OrderBy(Function(W) W.Servico), 1, Sem_Evento:=True)
    End Sub

    Public ReadOnly Property UF As String
        Get
            Return _UF
        End Get
    End Property

    Public Property Consulta_NFe As String
        Get
            Return Endereco_Lista("Consulta_NFe")
        End Get
        Set(value As String)
            Definir_Endereco("Consulta_NFe", value)
        End Set
    End Property

    Public Property Inutilizacao_NFe As String
        Get
            Return Endereco_Lista("Inutilizacao_NFe")
        End Get
        Set(value As String)
            Definir_Endereco("Inutilizacao_NFe", value)
        End Set
    End Property

    Public Property Autorizacao_NFe As String
        Get
            Return Endereco_Lista("Autorizacao_NFe")
        End Get
        Set(value As String)
            Definir_Endereco("Autorizacao_NFe", value)
        End Set
    End Property

    Public Property Retorno_Autorizacao As String
        Get
            Return Endereco_Lista("Retorno_Autorizacao")
        End Get
        Set(value As String)
            Definir_Endereco("Retorno_Autorizacao", value)
        End Set
    End Property

    Public Property Status_Servico As String
        Get
            Return Endereco_Lista("Status_Servico")
        End Get
        Set(value As String)
            Definir_Endereco("Status_Servico", value)
        End Set
    End Property

    Public Property Recepcao_Evento As String
        Get
            Return Endereco_Lista("Recepcao_Evento")
        End Get
        Set(value As String)
            Definir_Endereco("Recepcao_Evento", value)
        End Set
    End Property

    Public Property Consulta_Destinados As String
        Get
            Return Endereco_Lista("Consulta_Destinados")
        End Get
        Set(value As String)
            Definir_Endereco("Consulta_Destinados", value)
        End Set
    End Property

    Public Property Download_NFe As String
        Get
            Return Endereco_Lista("Download_NFe")
        End Get
        Set(value As String)
            Definir_Endereco("Download_NFe", value)
        End Set
    End Property

    Public Property QRCode As String
        Get
            Return Endereco_Lista("QRCode")
        End Get
        Set(value As String)
            Definir_Endereco("QRCode", value)
        End Set
    End Property

    Public Property Consulta_Chave_Acesso As String
        Get
            Return Endereco_Lista("Consulta_Chave_Acesso")
        End Get
        Set(value As String)
            Definir_Endereco("Consulta_Chave_Acesso", value)
        End Set
    End Property
    Private Function Endereco_Lista(Servico As String) As String
        Dim Linha_Servico = Lista.OfType(Of NFe_WebServices)().FirstOrDefault(Function(W) W.Servico = Servico)
        Return If(Linha_Servico Is Nothing, "", Linha_Servico.URL)
    End Function

    Private Sub Definir_Endereco(Servico As String, URL As String)
        Dim Linha_Servico = Lista.OfType(Of NFe_WebServices)().FirstOrDefault(Function(W) W.Servico = Servico)
        If Linha_Servico Is Nothing Then
            Linha_Servico = New NFe_WebServices With {.UF = _UF, .Modelo = _Modelo, .Tipo_Emissao = _Tipo_Emissao, .Servico = Servico}
            Contexto_Lista.Set(Of NFe_WebServices)().Add(Linha_Servico)
            Lista.Add(Linha_Servico)
        End If
        Linha_Servico.URL = If(URL, "").Trim()
        Envia_Propriedade_Alterada(Servico)
    End Sub

    ''' <summary>Writes the addresses and raises Gravar_Lista_Concluido with the error, if any, and the count of changes.</summary>
    Public Overrides Sub Gravar_Lista()
        Dim Alteracoes As Integer = Contexto_Lista.ChangeTracker.Entries(Of NFe_WebServices)().Count(Function(E) E.State <> System.Data.Entity.EntityState.Unchanged)
        Dim Falha As Exception = Nothing
        Try
            MyBase.Gravar_Lista()
        Catch ex As Exception
            Falha = ex
        End Try
        RaiseEvent Gravar_Lista_Concluido(Me, Falha, If(Falha Is Nothing, Alteracoes, 0))
        If Falha IsNot Nothing Then Throw Falha
    End Sub

    ''' <summary>The NF-e addresses written become the ones in use.</summary>
    Public Sub Atualiza_Ambiente_WebServices()
        Atualizar_Enderecos()
    End Sub

    ''' <summary>The NFC-e addresses written become the ones in use.</summary>
    Public Sub Atualiza_Ambiente_WebServices_NFCe()
        Atualizar_Enderecos()
    End Sub

    Private Sub Atualizar_Enderecos()
        SyncLock _Enderecos
            For Each W In Lista.OfType(Of NFe_WebServices)()
                _Enderecos(Chave(W.Modelo, W.Tipo_Emissao, W.Servico)) = W.URL
            Next
        End SyncLock
    End Sub

    Private Shared Function Chave(Modelo As String, Tipo_Emissao As Integer, Servico As String) As String
        Return Modelo & "|" & Tipo_Emissao & "|" & Servico
    End Function

    ''' <summary>
    ''' The address in use of a service of the model ("" when none was given), for the current branch's issuing mode of
    ''' the model (normal without a branch): the first time one of the model and mode is asked for, the addresses written
    ''' for the branch's state and that mode are read.
    ''' </summary>
    Public Shared Function Endereco(Modelo As String, Servico As String) As String
        Dim Filial = Ambiente.Filial_Atual.Instancia
        Dim NFCe As Boolean = Modelo = "65"
        Dim Tipo As Integer = If(Filial Is Nothing, 0, CInt(If(NFCe, Filial.NFCe_Tipo_Emissao, Filial.NFe_Tipo_Emissao)))
        If Tipo = 0 Then Tipo = 1
        SyncLock _Enderecos
            If _Modelos_Lidos.Add(Modelo & "|" & Tipo) AndAlso Filial IsNot Nothing Then
                Call New Classe_NFe_WebServices(Tipo, If(NFCe, Identificacao_Documento.NFCe, Identificacao_Documento.NFe)).Atualizar_Enderecos()
            End If
            Dim URL As String = Nothing
            Return If(_Enderecos.TryGetValue(Chave(Modelo, Tipo, Servico), URL), URL, "")
        End SyncLock
    End Function

End Class
