Imports System.Collections.ObjectModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

''' <summary>
''' The grouped collection search (BuscaCobrancaAgrupada): the accounts in collection whose step is due, one line per
''' customer (how many accounts, their total, the oldest due date and the days late), as the filters select them (a
''' note, coupon or sequence selects the accounts the settlement of its movement made).
''' Montar_Informacoes_Filtro first puts the overdue accounts of the branch into collection; Buscar_Informacoes reads.
''' </summary>
Public Class Classe_Financeiro_Cobranca_Busca_Agrupada_v2
    Inherits BindableBase

    ''' <summary>The accounts in collection of one customer.</summary>
    Public Class Cobranca_Agrupada
        Public Property Ordem_Cli_For As Integer
        Public Property Nome_Cliente As String
        Public Property Quantidade As Integer
        Public Property Valor_Total As Decimal
        Public Property Vencimento_Mais_Antigo As Date?
        Public ReadOnly Property Dias_Atraso As Integer
            Get
                Return If(Vencimento_Mais_Antigo.HasValue, Math.Max(0, CInt((Date.Today - Vencimento_Mais_Antigo.Value.Date).TotalDays)), 0)
            End Get
        End Property
    End Class

    Private _Lista_Cobranca_Agrupada As New ObservableCollection(Of Cobranca_Agrupada)

    Public ReadOnly Property Filtro As New Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro

    Public Property Lista_Cobranca_Agrupada As ObservableCollection(Of Cobranca_Agrupada)
        Get
            Return _Lista_Cobranca_Agrupada
        End Get
        Set(value As ObservableCollection(Of Cobranca_Agrupada))
            SetProperty(_Lista_Cobranca_Agrupada, value)
        End Set
    End Property

    ''' <summary>Puts the overdue accounts of the branch chosen (all branches when none) into collection.</summary>
    Public Function Montar_Informacoes_Filtro() As Task
        Dim Filial = Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro.Ordem(Filtro.Detalhe_Filial)
        Return Task.Run(Sub()
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                Classe_Cobranca_Manutencao.Iniciar_Cobranca(Contexto, Filial)
                            End Using
                        End Sub)
    End Function

    ''' <summary>Reads into Lista_Cobranca_Agrupada the open steps due up to today that the filters select, grouped by customer.</summary>
    Public Function Buscar_Informacoes() As Task
        Dim Filial = Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro.Ordem(Filtro.Detalhe_Filial)
        Dim Cliente = Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro.Ordem(Filtro.Detalhe_Cliente)
        Dim Vendedor = Classe_Financeiro_Cobranca_Busca_Agrupada_Filtro.Ordem(Filtro.Detalhe_Vendedor)
        Dim Venc_De = Filtro.Venc_Inicio, Venc_Ate = Filtro.Venc_Ate, Emissao_De = Filtro.Emissao_Inicio, Emissao_Ate = Filtro.Emissao_Ate
        Dim Descricao = If(Filtro.Descricao, "").Trim(), Nosso_Numero = If(Filtro.Nosso_Numero, "").Trim(), Valor = Filtro.Valor, Opcao = Filtro.Valor_Opcao
        Dim Tipo = If(Filtro.Tipo_Cobranca.HasValue, Classe_Financeiro_Contas_Filtros_v2.Codigo(Filtro.Tipo_Cobranca.Value), "")
        Dim Nota = If(Filtro.Nota, "").Trim(), Cupom = If(Filtro.Cupom, "").Trim(), Sequencia = CInt(Val(Filtro.Sequencia)), Avulsas = Filtro.Mostrar_Avulsas
        Dim Minhas = Filtro.Mostrar_Minhas, Outros = Filtro.Mostrar_Outros_Usuarios
        Dim Dias = If(Filtro.Limitar_Dias, Filtro.Quantidade_Dias, -1)
        Dim Usuario = Classe_Cobranca_Manutencao.Ordem_Usuario()
        Return Task.Run(Sub()
                            Using Contexto = Classe_Cobranca_Manutencao.Conectar()
                                Dim Ate = Date.Today.AddDays(1)
                                Dim Passos = Contexto.Set(Of View_Financeiro_Cobranca_Passos)().AsNoTracking().
                                    Where(Function(P) Not P.Concluido AndAlso (Not P.Data_Prevista.HasValue OrElse P.Data_Prevista < Ate))
                                If Filial <> 0 Then Passos = Passos.Where(Function(P) P.Ordem_Filial_Conta_Pagar = Filial)
                                If Cliente <> 0 Then Passos = Passos.Where(Function(P) P.Ordem_Cli_For = Cliente)
                                If Valor > 0 Then
                                    Select Case Opcao
                                        Case Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor.Igual : Passos = Passos.Where(Function(P) P.Valor_Base = Valor)
                                        Case Classe_Financeiro_Busca_Lancamentos_Bancarios.Opcoes_Valor.Menor_Ou_Igual : Passos = Passos.Where(Function(P) P.Valor_Base <= Valor)
                                        Case Else : Passos = Passos.Where(Function(P) P.Valor_Base >= Valor)
                                    End Select
                                End If
                                If Tipo <> "" Then Passos = Passos.Where(Function(P) P.Tipo_Conta_Pagar = Tipo)
                                If Descricao <> "" Then Passos = Passos.Where(Function(P) P.Descricao.Contains(Descricao))
                                If Venc_De.HasValue Then
                                    Dim De = Venc_De.Value
                                    Passos = Passos.Where(Function(P) P.Data_Vencimento >= De)
                                End If
                                If Venc_Ate.HasValue Then
                                    Dim Fim = Venc_Ate.Value.AddDays(1)
                                    Passos = Passos.Where(Function(P) P.Data_Vencimento < Fim)
                                End If
                                If Not Minhas Then Passos = Passos.Where(Function(P) P.Ordem_Responsavel <> 0 AndAlso P.Ordem_Responsavel <> Usuario)
                                If Not Outros Then Passos = Passos.Where(Function(P) P.Ordem_Responsavel = 0 OrElse P.Ordem_Responsavel = Usuario)
                                If Dias >= 0 Then
                                    Dim Limite = Date.Today.AddDays(-Dias)
                                    Passos = Passos.Where(Function(P) P.Data_Vencimento >= Limite)
                                End If
                                If Vendedor <> 0 OrElse Emissao_De.HasValue OrElse Emissao_Ate.HasValue OrElse Nosso_Numero <> "" OrElse
                                   Nota <> "" OrElse Cupom <> "" OrElse Sequencia <> 0 OrElse Not Avulsas Then
                                    Dim Contas As IQueryable(Of Financeiro_Contas) = Contexto.Set(Of Financeiro_Contas)()
                                    If Vendedor <> 0 Then Contas = Contas.Where(Function(C) C.Ordem_Vendedor1 = Vendedor OrElse C.Ordem_Vendedor2 = Vendedor)
                                    If Nosso_Numero <> "" Then Contas = Contas.Where(Function(C) C.Nosso_Numero = Nosso_Numero)
                                    If Emissao_De.HasValue Then
                                        Dim De = Emissao_De.Value
                                        Contas = Contas.Where(Function(C) C.Data_Emissao >= De)
                                    End If
                                    If Emissao_Ate.HasValue Then
                                        Dim Fim = Emissao_Ate.Value.AddDays(1)
                                        Contas = Contas.Where(Function(C) C.Data_Emissao < Fim)
                                    End If
                                    If Nota <> "" OrElse Cupom <> "" OrElse Sequencia <> 0 OrElse Not Avulsas Then
                                        ' The accounts made by the settlement of a movement (their origin), of the movements of the note, coupon and sequence.
                                        Dim Movimentos As IQueryable(Of Movimento) = Contexto.Set(Of Movimento)()
                                        If Sequencia <> 0 Then Movimentos = Movimentos.Where(Function(M) M.Sequencia = Sequencia)
                                        Dim Documentos = Contexto.Set(Of Movimento_Documentos_Fiscais)(), Cupom_Fiscal = Classe_Movimento_Documentos_Fiscais.Modelo_Cupom_Fiscal
                                        If Nota <> "" Then Movimentos = Movimentos.Where(Function(M) Documentos.Any(Function(D) D.Ordem_Movimento = M.Ordem AndAlso D.Modelo <> Cupom_Fiscal AndAlso D.Numero = Nota))
                                        If Cupom <> "" Then Movimentos = Movimentos.Where(Function(M) Documentos.Any(Function(D) D.Ordem_Movimento = M.Ordem AndAlso D.Modelo = Cupom_Fiscal AndAlso D.Numero = Cupom))
                                        Dim Ordens_Movimento = Movimentos.Select(Function(M) M.Ordem)
                                        Dim Registros = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Where(Function(R) Ordens_Movimento.Contains(R.Ordem_Movimento)).Select(Function(R) R.Ordem)
                                        Contas = Contas.Where(Function(C) Registros.Contains(C.Ordem_Formas_Recebimento_Pagamento_Origem))
                                    End If
                                    Dim Ordens = Contas.Select(Function(C) C.Ordem)
                                    Passos = Passos.Where(Function(P) Ordens.Contains(P.Ordem_Conta))
                                End If
                                Lista_Cobranca_Agrupada = New ObservableCollection(Of Cobranca_Agrupada)(
                                    Passos.ToList().GroupBy(Function(P) P.Ordem_Cli_For).
                                    Select(Function(G) New Cobranca_Agrupada With {
                                        .Ordem_Cli_For = G.Key, .Nome_Cliente = G.First().Nome_Cliente, .Quantidade = G.Count(),
                                        .Valor_Total = G.Sum(Function(P) P.Valor_Base), .Vencimento_Mais_Antigo = G.Min(Function(P) P.Data_Vencimento)}).
                                    OrderBy(Function(G) G.Vencimento_Mais_Antigo).ThenBy(Function(G) G.Nome_Cliente))
                            End Using
                        End Sub)
    End Function

End Class
