Imports System.Threading.Tasks
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports S9_Classe_Dados

''' <summary>
''' The dispatch of the own vehicles: the trips (View_Transporte_Proprio) that carry sales not
''' yet delivered nor returned (View_Movimento_Entrega of the trip without Entregue_Em), with their
''' situation (waiting, dispatched). Despachar marks the trips chosen as dispatched; Tem_Todas_NFes
''' tells whether every sale they carry has its NF-e authorised.
''' </summary>
Public Class Classe_Transporte_Despacho
    Inherits S9Classe_Dados(Of View_Transporte_Proprio)

    ''' <summary>The dispatch ended (ex: the error, or Nothing).</summary>
    Public Event Despacho_Concluido(ex As Exception)

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>The trips found by the last search.</summary>
    Public ReadOnly Property Resultados As IList
        Get
            Return Lista
        End Get
    End Property

    Public Overrides Function Monta_Query_Pro(Contexto_Pesquisa As S9DbContext) As IQueryable
        Dim Entregas = Contexto_Pesquisa.Set(Of View_Movimento_Entrega)()
        Return Contexto_Pesquisa.Set(Of View_Transporte_Proprio)().
            Where(Function(V) Entregas.Any(Function(E) E.Ordem_Transporte = V.Ordem AndAlso Not E.Entregue_Em.HasValue)).
            OrderBy(Function(V) V.Situacao).ThenBy(Function(V) V.Nome)
    End Function

    ''' <summary>Searches the trips in the background; Pesquisa_Concluida tells the end.</summary>
    Public Overrides Sub Pesquisar()
        Task.Run(Sub() Pesquisar_Sincrono())
    End Sub

    ''' <summary>Searches the trips now (every row, read again from the database).</summary>
    Public Sub Pesquisar_Sincrono()
        Contexto_Lista = Nothing
        Executa_Pesquisa(Monta_Query_Pro(Contexto_Lista), 1, False, True)
        ' The vehicle keeps its freight and driver by Ordem: their codes and names are read from their registers.
        For Each Veiculo As View_Transporte_Proprio In Lista
            Dim Ordem_Frete = Veiculo.Ordem_Frete, Ordem_Responsavel = Veiculo.Ordem_Responsavel
            Dim Frete = Contexto_Lista.Set(Of Frete)().FirstOrDefault(Function(F) F.Ordem = Ordem_Frete)
            Dim Motorista = Contexto_Lista.Set(Of Funcionarios)().FirstOrDefault(Function(F) F.Ordem = Ordem_Responsavel)
            Veiculo.Transportadora_Codigo = Frete?.Codigo
            Veiculo.Transportadora_Nome = Frete?.Nome
            Veiculo.Motorista_Codigo = Motorista?.Codigo
            Veiculo.Motorista_Nome = Motorista?.Nome
        Next
        Envia_Propriedade_Alterada("Resultados")
    End Sub

    ''' <summary>Whether every sale not delivered of the trips Ordens_Transporte has its NF-e (model 55) authorised.</summary>
    Public Function Tem_Todas_NFes(Ordens_Transporte As IEnumerable(Of Integer)) As Task(Of Boolean)
        Dim Ordens = Ordens_Transporte.ToList()
        Return Task.Run(Function()
                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                Dim Notas = Contexto.Set(Of View_Movimento_Resumo_NFe)()
                                Return Not Contexto.Set(Of View_Movimento_Entrega)().
                                    Where(Function(E) Ordens.Contains(E.Ordem_Transporte) AndAlso Not E.Entregue_Em.HasValue).
                                    Any(Function(E) Not Notas.Any(Function(N) N.Ordem_Movimento = E.Ordem_Movimento AndAlso N.Modelo = "55" AndAlso N.Protocolo_Autorizacao IsNot Nothing AndAlso N.Protocolo_Autorizacao <> ""))
                            End Using
                        End Function)
    End Function

    ''' <summary>Dispatches the trips in the background; Despacho_Concluido tells the end.</summary>
    Public Sub Inicia_Despacho(Ordens_Transporte As IEnumerable(Of Integer))
        Dim Ordens = Ordens_Transporte.ToList()
        Task.Run(Sub() Despachar(Ordens))
    End Sub

    ''' <summary>Marks the trips Ordens_Transporte as dispatched (Situacao_Transporte.Despachado).</summary>
    Public Sub Despachar(Ordens_Transporte As IEnumerable(Of Integer))
        Dim Erro As Exception = Nothing
        Try
            Dim Ordens = Ordens_Transporte.ToList()
            Dim Despachado = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Situacao_Transporte.Despachado))
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                For Each Veiculo In Contexto.Set(Of View_Transporte_Proprio)().Where(Function(V) Ordens.Contains(V.Ordem)).ToList()
                    Veiculo.Situacao = Despachado
                Next
                Contexto.SaveChanges()
            End Using
        Catch ex As Exception
            Erro = ex
        End Try
        RaiseEvent Despacho_Concluido(Erro)
    End Sub

End Class
