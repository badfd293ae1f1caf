Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the bank accounts register, the same for every branch and user: the range of codes
''' (Faixa_Inicio to Faixa_Fim) within which the register proposes the next code (Classe_Contas_Bancarias.Proximo_Codigo);
''' no end (0) proposes any code. Gravar_Lista_Sync writes them; Cancela_Alteracoes drops the unsaved ones.
''' </summary>
Public Class Classe_Contas_Bancarias_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, 0, 0, "CONFIGURACOES_CONTAS_BANCARIAS", "", True)
    End Sub

    ''' <summary>Tells the screen that every setting may have changed (after Cancela_Alteracoes).</summary>
    Public Sub Envia_Propriedades_Alteradas()
        Envia_Propriedade_Alterada("")
    End Sub

    Public Property Faixa_Inicio As Long
        Get
            Return Valor_Campo_Tipado("FAIXA_INICIO", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("FAIXA_INICIO") = value
        End Set
    End Property

    Public Property Faixa_Fim As Long
        Get
            Return Valor_Campo_Tipado("FAIXA_FIM", 0L)
        End Get
        Set(value As Long)
            Valor_Campo("FAIXA_FIM") = value
        End Set
    End Property

    ''' <summary>The first code of Faixa_Inicio..Faixa_Fim that is not in Usados (0 when all are taken).</summary>
    Public Shared Function Primeiro_Livre(Faixa_Inicio As Long, Faixa_Fim As Long, Usados As IEnumerable(Of Long)) As Long
        Dim Tomados As New HashSet(Of Long)(Usados)
        For Codigo = Math.Max(1, Faixa_Inicio) To Faixa_Fim
            If Not Tomados.Contains(Codigo) Then Return Codigo
        Next
        Return 0
    End Function

End Class
