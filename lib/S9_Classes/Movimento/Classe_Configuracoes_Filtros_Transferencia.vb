Imports System.Runtime.CompilerServices
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the search of transfers between branches, kept per branch and user: the
''' situation (effected or pending), the kinds (Tipo_1 ... Tipo_3: the codes of
''' Movimento_Transferencias.Tipo), the branch the transfers go to and the employee who effected
''' them. Limpa_Propriedades brings them back to the defaults; Gravar_Lista keeps them.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Transferencia
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Usuario_Confirmou As New Detalhes_Sub_Tabela(Of Funcionarios)(S9DbContext.Conexao, "Codigo", "Apelido", "Ordem")

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), Ordem_De(Ambiente.Usuario_Atual.Instancia), "Busca_Transferencia_Entre_Filiais", "", True)
        Dim Ordem = Valor_Campo_Tipado("Ordem_Usuario_Confirmou", 0)
        If Ordem = 0 Then Detalhe_Usuario_Confirmou.Inicializar() Else Detalhe_Usuario_Confirmou.Valor_Salvar = Ordem
    End Sub

    ''' <summary>Effected transfers are listed.</summary>
    Public Property Situacao_Concluida As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Pending transfers are listed.</summary>
    Public Property Situacao_Em_Andamento As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_1 As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_2 As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    Public Property Tipo_3 As Boolean
        Get
            Return Ler(True)
        End Get
        Set(value As Boolean)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The branch the transfers go to (0: any).</summary>
    Public Property Ordem_Filial_Destino As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    ''' <summary>The employee chosen in Detalhe_Usuario_Confirmou (0: any).</summary>
    Public ReadOnly Property Ordem_Usuario_Confirmou As Integer
        Get
            Return Classe_Configuracoes_Filtros_Movimento.Ordem_Detalhe(Detalhe_Usuario_Confirmou)
        End Get
    End Property

    ''' <summary>Keeps the filters (the employee's key included) for the next search.</summary>
    Public Overrides Sub Gravar_Lista()
        Valor_Campo("Ordem_Usuario_Confirmou") = Ordem_Usuario_Confirmou
        MyBase.Gravar_Lista()
    End Sub

    ''' <summary>Back to the defaults: every situation and kind, any branch, any employee.</summary>
    Public Sub Limpa_Propriedades()
        Situacao_Concluida = True
        Situacao_Em_Andamento = True
        Tipo_1 = True : Tipo_2 = True : Tipo_3 = True
        Ordem_Filial_Destino = 0
        Detalhe_Usuario_Confirmou.Inicializar()
    End Sub

    ''' <summary>The codes of Movimento_Transferencias.Tipo chosen (none chosen: every kind).</summary>
    Public Function Tipos_Selecionados() As List(Of String)
        Dim Tipos As New List(Of String)
        If Tipo_1 Then Tipos.Add("1")
        If Tipo_2 Then Tipos.Add("2")
        If Tipo_3 Then Tipos.Add("3")
        Return Tipos
    End Function

    ''' <summary>The transfers of Consulta that meet the filters.</summary>
    Public Function Filtrar(Consulta As IQueryable(Of Movimento_Transferencias)) As IQueryable(Of Movimento_Transferencias)
        Dim Efetivada = Classe_Movimento_Transferencias.Codigo(Enumerador.Situacao_Transferencia.Efetivada)
        If Not Situacao_Concluida Then Consulta = Consulta.Where(Function(T) T.Situacao <> Efetivada)
        If Not Situacao_Em_Andamento Then Consulta = Consulta.Where(Function(T) T.Situacao = Efetivada)
        Dim Tipos = Tipos_Selecionados()
        If Tipos.Count > 0 AndAlso Tipos.Count < 3 Then Consulta = Consulta.Where(Function(T) Tipos.Contains(T.Tipo))
        Dim Destino = Ordem_Filial_Destino
        If Destino <> 0 Then Consulta = Consulta.Where(Function(T) T.Ordem_Filial_Para = Destino)
        Dim Usuario = Ordem_Usuario_Confirmou
        If Usuario <> 0 Then Consulta = Consulta.Where(Function(T) T.Ordem_Usuario_Confirmou = Usuario)
        Return Consulta
    End Function

End Class
