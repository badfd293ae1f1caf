Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The transfer data of a movement (table Movimento_Transferencias): number, description, the
''' branch it goes to, its situation (pending until effected) and the entry operation of the
''' receiving branch.
''' </summary>
Public Class Classe_Movimento_Transferencias
    Inherits S9Classe_Dados(Of Movimento_Transferencias)

    Private _Permite_Exibir_Data_Criacao As Boolean
    Private _Detalhes_Filial_Para As Detalhes_Sub_Tabela(Of Filiais)
    Private _Detalhe_Operacao_Entrada As Detalhes_Sub_Tabela(Of Operacoes)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>Whether the screen shows the creation date (only on its first tab).</summary>
    Public Property Permite_Exibir_Data_Criacao As Boolean
        Get
            Return _Permite_Exibir_Data_Criacao
        End Get
        Set(value As Boolean)
            SetProperty(_Permite_Exibir_Data_Criacao, value)
        End Set
    End Property

    ''' <summary>The branch the transfer goes to (Linha.Ordem_Filial_Para); Valor_Adicional is its key.</summary>
    Public ReadOnly Property Detalhes_Filial_Para As Detalhes_Sub_Tabela(Of Filiais)
        Get
            If _Detalhes_Filial_Para Is Nothing Then
                _Detalhes_Filial_Para = New Detalhes_Sub_Tabela(Of Filiais)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem", Campo_Adicional:="Ordem")
                AddHandler _Detalhes_Filial_Para.Valor_SalvarChanged,
                    Sub()
                        If Linha IsNot Nothing Then Linha.Ordem_Filial_Para = CInt(If(_Detalhes_Filial_Para.Valor_Salvar, 0))
                        Envia_Propriedade_Alterada("Filial_Para_Nome")
                    End Sub
            End If
            Return _Detalhes_Filial_Para
        End Get
    End Property

    ''' <summary>The name of the branch the transfer goes to (bound two-way by a read-only field: set keeps the branch chosen).</summary>
    Public Property Filial_Para_Nome As String
        Get
            Return CStr(If(Detalhes_Filial_Para.Valor_Detalhe, ""))
        End Get
        Set(value As String)
        End Set
    End Property

    ''' <summary>The entry operation the receiving branch uses (Linha.Ordem_Operacao_Entrada).</summary>
    Public ReadOnly Property Detalhe_Operacao_Entrada As Detalhes_Sub_Tabela(Of Operacoes)
        Get
            If _Detalhe_Operacao_Entrada Is Nothing Then
                _Detalhe_Operacao_Entrada = New Detalhes_Sub_Tabela(Of Operacoes)(S9DbContext.Conexao, "Codigo", "Nome", "Ordem")
                AddHandler _Detalhe_Operacao_Entrada.Valor_SalvarChanged,
                    Sub() If Linha IsNot Nothing Then Linha.Ordem_Operacao_Entrada = CInt(If(_Detalhe_Operacao_Entrada.Valor_Salvar, 0))
            End If
            Return _Detalhe_Operacao_Entrada
        End Get
    End Property

    ''' <summary>A new pending transfer from the current branch, to no branch yet, with no entry operation.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Situacao = Codigo(Enumerador.Situacao_Transferencia.Pendente)
        Linha.Tipo_Transferencia = Codigo(Enumerador.Tipo_Transferencia.Filial)
        Linha.Mostrar_Preco = True
        Detalhes_Filial_Para.Valor_Salvar = Nothing
        Detalhe_Operacao_Entrada.Valor_Salvar = Nothing
    End Sub

    ''' <summary>Reads the transfer of the movement, a new one when it has none.</summary>
    Public Overloads Sub Pesquisar(Ordem_Movimento As Integer)
        If Not Acha1(Function(T) T.Ordem_Movimento = Ordem_Movimento, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Movimento = Ordem_Movimento
        End If
        Detalhes_Filial_Para.Valor_Salvar = If(Linha.Ordem_Filial_Para = 0, Nothing, CObj(Linha.Ordem_Filial_Para))
        Detalhe_Operacao_Entrada.Valor_Salvar = If(Linha.Ordem_Operacao_Entrada = 0, Nothing, CObj(Linha.Ordem_Operacao_Entrada))
    End Sub

    Public ReadOnly Property Pendente As Boolean
        Get
            Return Linha IsNot Nothing AndAlso Linha.Situacao = Codigo(Enumerador.Situacao_Transferencia.Pendente)
        End Get
    End Property

    Friend Shared Function Codigo(Valor As [Enum]) As String
        Return CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Valor))
    End Function

End Class
