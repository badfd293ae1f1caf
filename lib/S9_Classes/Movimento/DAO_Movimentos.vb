Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' Searches of movements read through a connection the caller holds open (S9_BD_Dados.Conexao).
''' </summary>
Public Module DAO_Movimentos

    ''' <summary>
    ''' The exit movements of the kind given dated from Data_Inicial to Data_Final (whole days), in sequence order, each
    ''' with the shipping data recorded for it. Incluir_Desefetivados: also those undone; Somente_Filial_Atual: only the
    ''' current branch's; a customer, salesperson, operation or technician given (not 0) narrows the search to it.
    ''' </summary>
    Public Function Buscar_Movimentos_V2(Tipo As TM_Saida_Venda, Incluir_Desefetivados As Boolean, Data_Inicial As Date, Data_Final As Date,
                                         Optional Ordem_Cli_For As Integer = 0, Optional Ordem_Vendedor As Integer = 0,
                                         Optional Somente_Filial_Atual As Boolean = False, Optional Ordem_Operacao As Integer = 0,
                                         Optional Ordem_Tecnico As Integer = 0, Optional Conexao As S9_BD_Dados.Conexao = Nothing) As List(Of Movimento_Envio_Avulso)
        Dim Saida = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Enumerador.Tipos_Operacao.Saida))
        Dim Codigo_Tipo = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(CType(Tipo, Enumerador.Operacao_Saida)))
        Dim De = Data_Inicial.Date
        Dim Ate = Data_Final.Date.AddDays(1)
        Dim Filial = If(Somente_Filial_Atual AndAlso Ambiente.Filial_Atual.Instancia IsNot Nothing, CInt(Ambiente.Filial_Atual.Instancia.Ordem), 0)

        Dim Propria = Conexao Is Nothing
        If Propria Then Conexao = New S9_BD_Dados.Conexao
        Try
            Dim Contexto = Conexao.Contexto
            Dim Consulta = Contexto.Set(Of View_Movimento_Pesquisa)().
                Where(Function(M) M.Entrada_Saida = Saida AndAlso M.Tipo_Operacao = Codigo_Tipo AndAlso M.Data >= De AndAlso M.Data < Ate AndAlso
                                  (Incluir_Desefetivados OrElse Not M.Desefetivado) AndAlso (Filial = 0 OrElse M.Ordem_Filial = Filial) AndAlso
                                  (Ordem_Cli_For = 0 OrElse M.Ordem_Cli_For = Ordem_Cli_For) AndAlso (Ordem_Vendedor = 0 OrElse M.Ordem_Vendedor1 = Ordem_Vendedor) AndAlso
                                  (Ordem_Operacao = 0 OrElse M.Ordem_Operacao = Ordem_Operacao) AndAlso (Ordem_Tecnico = 0 OrElse M.Ordem_Tecnico1 = Ordem_Tecnico))
            Return (From M In Consulta
                    Group Join E In Contexto.Set(Of Movimento_Dados_Envio)() On M.Ordem_Movimento Equals E.Ordem_Movimento Into Envios = Group
                    From E In Envios.DefaultIfEmpty()
                    Order By M.Sequencia
                    Select New Movimento_Envio_Avulso With {.Ordem_Movimento = M.Ordem_Movimento, .Sequencia = M.Sequencia, .Data = M.Data,
                                                            .Codigo = M.Codigo, .Nome = M.Nome, .Data_Envio = E.Data_Envio,
                                                            .Modo_Envio = E.Modo_Envio, .Numero_Envio = E.Numero_Envio}).ToList()
        Finally
            If Propria Then Conexao.Dispose()
        End Try
    End Function

End Module
