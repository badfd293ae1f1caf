' Looks up Brazilian postal-code (CEP) addresses in a separate CEP database and exposes the
' results as a non-editable list of Logradouros_Detalhe. Every query reads its criteria from the
' shared Classe_CEP_Pesquisa controller. Retorna_Endereco_Cep does a one-off synchronous lookup on
' its own context. The two async Busca routines fill the list on a background task through the
' base class's Contexto_Lista, announce Total_Registros and then raise Terminou_Pesquisa.
' Verifica_Base_S9_Cep must succeed before searching, or it throws Falha_Conexao.
Imports System.Data.Entity
Imports S9_Classe_Dados
Imports S9_Classe_Dados.S9DbContext
Imports S9_Sync_Classes

Public Class Classe_Funcoes_Cep
    Inherits S9_Classe_Dados.S9Classe_Dados(Of Logradouros)

#Region "Iniciadores da Classe"
    Public Sub New()
        ' The base class gets the same CEP connection and ArqID path that Retorna_Endereco_Cep
        ' uses, so both kinds of lookup read the same database.
        MyBase.New(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9_CEP, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)

        ' Created here so the queries always find a criteria object, unless the property setter
        ' later replaces it with Nothing.
        _Controlador_Cep_Pesquisa = New Classe_CEP_Pesquisa()

        Qtde_Por_Pagina = 0
    End Sub
#End Region 'Iniciadores da Classe

#Region "Propriedades"

    ''' <summary>
    ''' Raised only after the background query has finished and Total_Registros has been announced,
    ''' so handlers see the filled list.
    ''' </summary>
    Public Event Terminou_Pesquisa()
    Private _Controlador_Cep_Pesquisa As Classe_CEP_Pesquisa

    Public Property Controlador_Cep_Pesquisa As Classe_CEP_Pesquisa
        Get
            Return _Controlador_Cep_Pesquisa
        End Get
        Set(value As Classe_CEP_Pesquisa)
            _Controlador_Cep_Pesquisa = value
        End Set
    End Property

    Private _Total_Registros As Integer

    Public ReadOnly Property Total_Registros As Integer
        Get
            If Lista Is Nothing Then
                Return 0
            Else
                Return Lista.Count
            End If
        End Get
    End Property

    ''' <summary>
    ''' The list is created lazily, as an empty non-editable list of Logradouros_Detalhe, on first
    ''' read. Total_Registros and Limpa_Enderecos both rely on this to never get Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property Lista As System.Collections.IList
        Get

            If MyBase.Lista Is Nothing Then
                Inicia_Lista_Nao_Editavel(Of Logradouros_Detalhe)(Nothing, False, False)
            End If

            Return MyBase.Lista
        End Get
    End Property
#End Region 'Propriedades

#Region "Função de Retorno"

    Public Function Retorna_Endereco_Cep() As Logradouros_Detalhe
        ' Uses its own context, disposed by the Using, so this lookup does not touch the bound
        ' list or Contexto_Lista.
        Using db As S9DbContext = S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9_CEP, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)

        Dim Cadastros = db.[Set](Of Logradouros)()

        ' The CEP must match exactly. There is no Order By, so when several rows share a CEP,
        ' FirstOrDefault takes whichever row the database returns first. It returns Nothing when
        ' no row matches.
        Dim Filtrados = From Logradouros In Cadastros
                        Where Logradouros.Cep = _Controlador_Cep_Pesquisa.CEP

        'Logradouros_Reduzido
        Dim Detalhe_Logradouros = From Logradouros In Filtrados
                                  Select New Logradouros_Detalhe With {.Tipo = Logradouros.Tipo,
                                                                       .Endereco = Logradouros.Endereco,
                                                                       .Complemento = Logradouros.Complemento,
                                                                       .Cep = Logradouros.Cep,
                                                                       .Bairro = Logradouros.Bairro,
                                                                       .Cidade = Logradouros.Cidade,
                                                                       .Estado = Logradouros.UF}

        Return Detalhe_Logradouros.FirstOrDefault
        End Using
    End Function


#End Region 'Função de Retorno

#Region "Rotinas"

    ''' <summary>
    ''' An Async Sub cannot be awaited by the caller, so completion is signalled only through
    ''' Terminou_Pesquisa. A failure inside the task is rethrown at the Await, not returned to the
    ''' caller.
    ''' </summary>
    Public Async Sub Busca_Endereco_por_Cep()

        Await Task.Run(AddressOf ListByCepSorted)

        RaiseEvent Terminou_Pesquisa()

    End Sub

    Private Sub ListByCepSorted()

        Dim Cadastros = Contexto_Lista.[Set](Of Logradouros)()

        ' Ordering by Tipo and then Endereco keeps rows for the same CEP in a stable order in the
        ' list.
        Dim Filtrados = From Logradouros In Cadastros
                        Where Logradouros.Cep = _Controlador_Cep_Pesquisa.CEP
                        Order By Logradouros.Tipo, Logradouros.Endereco


        'Logradouros_Reduzido
        Dim Detalhe_Logradouros = From Logradouros In Filtrados
                                  Select New Logradouros_Detalhe With {.Tipo = Logradouros.Tipo,
                                                                       .Endereco = Logradouros.Endereco,
                                                                       .Complemento = Logradouros.Complemento,
                                                                       .Cep = Logradouros.Cep,
                                                                       .Bairro = Logradouros.Bairro,
                                                                       .Cidade = Logradouros.Cidade,
                                                                       .Estado = Logradouros.UF}


        Executa_Pesquisa(Detalhe_Logradouros, 1, False, True, False, False, False)

        ' The string must match the property name exactly, or bound views will not refresh the
        ' count after the list changes.
        Envia_Propriedade_Alterada("Total_Registros")

    End Sub

    Public Async Sub Busca_Cep_por_Endereco()

        Await Task.Run(AddressOf SearchByAddress)

        RaiseEvent Terminou_Pesquisa()

    End Sub

    Private Sub SearchByAddress()

        Dim Cadastros = Contexto_Lista.[Set](Of Logradouros)()

        ' Endereco is a substring match, so "Paulista" finds "Avenida Paulista". Cidade and UF
        ' must match exactly, so an empty city or state returns no rows.
        Dim Filtrados = From Logradouros In Cadastros
                        Where Logradouros.Endereco.Contains(_Controlador_Cep_Pesquisa.Logradouro) And
                              Logradouros.Cidade = _Controlador_Cep_Pesquisa.Cidade And
                              Logradouros.UF = _Controlador_Cep_Pesquisa.Estado
                        Order By Logradouros.Tipo, Logradouros.Endereco


        'Logradouros_Reduzido
        Dim Detalhe_Logradouros = From Logradouros In Filtrados
                                  Select New Logradouros_Detalhe With {.Tipo = Logradouros.Tipo,
                                                                       .Endereco = Logradouros.Endereco,
                                                                       .Complemento = Logradouros.Complemento,
                                                                       .Cep = Logradouros.Cep,
                                                                       .Bairro = Logradouros.Bairro,
                                                                       .Cidade = Logradouros.Cidade,
                                                                       .Estado = Logradouros.UF}


        Executa_Pesquisa(Detalhe_Logradouros, 1, False, True, False, False, False)

        Envia_Propriedade_Alterada("Total_Registros")

    End Sub

    Public Sub Verifica_Base_S9_Cep()

        ' Uses the main Shop9 connection, not the CEP one, so that the check can still connect
        ' when S9_CEP is absent.
        Using Conexao As New SqlClient.SqlConnection(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9)
        Conexao.Open()

        Using Command As New SqlClient.SqlCommand("USE S9_CEP", Conexao)

        Try

            Command.ExecuteNonQuery()

        Catch ex As Exception

            ' Any failure of the USE statement, whatever its cause, is reported with this same
            ' "not installed" message.
            Throw New S9_Excecao.Excecoes.Classe_Dados_JaltaRio_LINQ.Falha_Conexao("A Base do CEP não está instalada, para utilizar desta funcionalidade instale-a.", Nothing, "")

        End Try
        End Using
        End Using


        'aqui testo se a base está instalada
        Dim Contexto As S9DbContext = S9DbContext.Conectar(
                S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9_CEP,
                S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID, False, Nothing)

        Try
            ' The count is discarded. The query only proves that the LOGRADOUROS table can be
            ' read, and any exception propagates after Finally disposes the context.
            Dim Total_Bases As Long = Contexto.Database.SqlQuery(Of Integer)("SELECT COUNT(*) FROM LOGRADOUROS").FirstOrDefault()
        Finally
            Contexto.Dispose()
            Contexto = Nothing
        End Try

    End Sub

    Public Sub Limpa_Enderecos()
        Controlador_Cep_Pesquisa.Limpa_Propriedades()
        ' Safe to call before any search, because the Lista getter creates the list if needed.
        Lista.Clear()
        Envia_Propriedade_Alterada("Total_Registros")
    End Sub

#End Region 'Rotinas

End Class
