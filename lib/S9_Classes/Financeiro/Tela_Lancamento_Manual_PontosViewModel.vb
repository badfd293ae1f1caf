Imports System.ComponentModel
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log

Namespace ViewModel.Tela_Lancamento_Manual_Pontos

    ''' <summary>
    ''' The manual points entry of Tela_Lancamento_Manual_Pontos: the entry (Controlador, the rule of the loyalty points
    ''' entry: branch, customer, description, kind "+" / "-" and points), the customer's points balance (Saldo_Cliente,
    ''' read as the customer changes and after each entry) and the commands of the screen: Gravar_AlteracoesCommand writes
    ''' the entry and starts a new one, Limpar_TelaCommand starts a new one. A refused or failed entry is told through
    ''' Ocorreu_Erro.
    ''' </summary>
    Public Class Tela_Lancamento_Manual_PontosViewModel
        Inherits JaltaRio_Classe_Dados.BindableBase

        Public Event Ocorreu_Erro(ex As Exception)

        Public ReadOnly Property Controlador As New Classe_Financeiro_Pontos_Lancamento(Enumerador.Financeiro.Tela_De_Origem.Tela_Fid_Ponto_Lanc)

        Private _Saldo_Cliente As Decimal
        Public Property Saldo_Cliente As Decimal
            Get
                Return _Saldo_Cliente
            End Get
            Set(value As Decimal)
                SetProperty(_Saldo_Cliente, value)
            End Set
        End Property

        Public ReadOnly Property Gravar_AlteracoesCommand As New Comando(AddressOf Gravar)
        Public ReadOnly Property Limpar_TelaCommand As New Comando(AddressOf Limpar)

        Public Sub New()
            AddHandler Controlador.Detalhe_Cli_For.Valor_SalvarChanged, AddressOf Ler_Saldo
        End Sub

        Private Sub Gravar()
            Try
                Controlador.Gravar_Linha()
                Log.Escrever([Enum].Modulo.Financeiro, [Enum].Telas.Tela_Fidelidade_Pontos_Cliente, [Enum].Acao_INTERMEDIARIO.Nenhum,
                    String.Format("Realizado {0} de {1} pontos - Cliente {2} {3}", If(Controlador.Valor_Dif = "+", "crédito", "débito"), Controlador.Valor,
                                  Controlador.Detalhe_Cli_For.Valor_Chave, Controlador.Detalhe_Cli_For.Valor_Detalhe))
                Ler_Saldo()
                Limpar()
            Catch ex As Exception
                RaiseEvent Ocorreu_Erro(ex)
            End Try
        End Sub

        Private Sub Limpar()
            Controlador.Nova_Linha()
            Saldo_Cliente = 0D
        End Sub

        ''' <summary>The points balance of the customer chosen today (0 with none).</summary>
        Private Sub Ler_Saldo()
            Dim Cli_For = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Controlador.Detalhe_Cli_For)
            If Cli_For = 0 Then
                Saldo_Cliente = 0D
                Exit Sub
            End If
            Try
                Saldo_Cliente = Classe_Financeiro_Pontos_Lancamento.Saldo_Cliente(Cli_For)
            Catch ex As Exception
                RaiseEvent Ocorreu_Erro(ex)
            End Try
        End Sub

    End Class

End Namespace
