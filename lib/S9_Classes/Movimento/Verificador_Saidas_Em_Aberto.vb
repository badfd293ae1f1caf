Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The exits of the current branch saved but not yet received (money not effected, not deleted): how many and their
''' total, read again by Atualiza_Valor when a sale screen writes or effects one. The main window may hold one.
''' </summary>
Public Class Verificador_Saidas_Em_Aberto
    Inherits BindableBase

    Private _Quantidade As Integer
    Private _Valor As Decimal

    Public Property Quantidade As Integer
        Get
            Return _Quantidade
        End Get
        Private Set(value As Integer)
            SetProperty(_Quantidade, value)
        End Set
    End Property

    Public Property Valor As Decimal
        Get
            Return _Valor
        End Get
        Private Set(value As Decimal)
            SetProperty(_Valor, value)
        End Set
    End Property

    ''' <summary>The open exits of the branch, by sequence.</summary>
    Public Shared Function Saidas_Em_Aberto(Ordem_Filial As Integer) As List(Of Movimento)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Using Contexto = S9DbContext.Conectar(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
            Return Contexto.Set(Of Movimento)().AsNoTracking().
                Where(Function(M) M.Ordem_Filial = Ordem_Filial AndAlso M.Entrada_Saida = Saida AndAlso
                                  Not M.Apagado AndAlso
                                  Not M.Efetivado_Financeiro).
                OrderBy(Function(M) M.Sequencia).ToList()
        End Using
    End Function

    ''' <summary>Counts and totals the open exits of the current branch again.</summary>
    Public Sub Atualiza_Valor()
        Dim Abertas = Saidas_Em_Aberto(Ambiente.Filial_Atual.Instancia.Ordem)
        Quantidade = Abertas.Count
        Valor = Abertas.Sum(Function(M) M.Preco_Final_Somado)
    End Sub

End Class
