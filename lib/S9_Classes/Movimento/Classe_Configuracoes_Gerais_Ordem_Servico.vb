Imports System.Runtime.CompilerServices
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The general settings of the service orders: the names the eight descriptive details of an order
''' take (kept under the screen name CONFIGURACOES_GERAIS_OS), the orders' situations and kinds.
''' Gravar_Linha writes the names.
''' </summary>
Public Class Classe_Configuracoes_Gerais_Ordem_Servico
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, "CONFIGURACOES_GERAIS_OS", "", True)
    End Sub

    Public ReadOnly Property Controlador_Situacoes As New Classe_Configuracoes_Gerais_Ordem_Servico_Situacoes
    Public ReadOnly Property Controlador_Tipos As New Classe_Configuracoes_Gerais_Ordem_Servico_Tipos

    ''' <summary>Writes the names of the details; a blank one is refused under its name (Campo_Obrigatorio_Branco "Detalhe 1" ... "Detalhe 8").</summary>
    Public Overrides Sub Gravar_Linha()
        Dim Nomes = {NOME_DETALHE1, NOME_DETALHE2, NOME_DETALHE3, NOME_DETALHE4, NOME_DETALHE5, NOME_DETALHE6, NOME_DETALHE7, NOME_DETALHE8}
        For I = 0 To Nomes.Length - 1
            If String.IsNullOrWhiteSpace(Nomes(I)) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Detalhe " & (I + 1))
        Next
        Gravar_Lista_Sync()
    End Sub

    Private Function Ler(Padrao As String, <CallerMemberName> Optional Campo As String = Nothing) As String
        Return Valor_Campo_Tipado(Campo, Padrao)
    End Function

    Private Sub Gravar(Valor As String, <CallerMemberName> Optional Campo As String = Nothing)
        Valor_Campo(Campo) = Valor
    End Sub

    Public Property NOME_DETALHE1 As String
        Get
            Return Ler("Detalhe 1")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE2 As String
        Get
            Return Ler("Detalhe 2")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE3 As String
        Get
            Return Ler("Detalhe 3")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE4 As String
        Get
            Return Ler("Detalhe 4")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE5 As String
        Get
            Return Ler("Detalhe 5")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE6 As String
        Get
            Return Ler("Detalhe 6")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE7 As String
        Get
            Return Ler("Detalhe 7")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property NOME_DETALHE8 As String
        Get
            Return Ler("Detalhe 8")
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property
    ''' <summary>Whether the order screens show detail 1 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE1 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE1", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE1") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 2 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE2 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE2", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE2") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 3 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE3 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE3", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE3") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 4 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE4 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE4", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE4") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 5 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE5 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE5", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE5") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 6 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE6 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE6", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE6") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 7 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE7 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE7", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE7") = value
        End Set
    End Property

    ''' <summary>Whether the order screens show detail 8 (shown unless turned off).</summary>
    Public Property EXIBIR_DETALHE8 As Boolean
        Get
            Return Valor_Campo_Tipado("EXIBIR_DETALHE8", True)
        End Get
        Set(value As Boolean)
            Valor_Campo("EXIBIR_DETALHE8") = value
        End Set
    End Property

End Class
