Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports System.Threading.Tasks
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the sale screens (exit movements). Somente_Busca makes a controller used only
''' to search and read movements (to copy or import their items), not to enter one.
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida
    Inherits Classe_Movimento(Of Movimento_Item_Saida, Classe_Movimento_Item_Saida_Tela_Saida)

    Private ReadOnly _Somente_Busca As Boolean

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(Somente_Busca As Boolean, Optional Tipo_Tela As Telas_Movimento = Telas_Movimento.Saida)
        MyBase.New(Tipo_Tela, New Classe_Movimento_Item_Saida_Tela_Saida)
        _Somente_Busca = Somente_Busca
    End Sub

    ''' <summary>True for a controller used only to search movements.</summary>
    Public ReadOnly Property Somente_Busca As Boolean
        Get
            Return _Somente_Busca
        End Get
    End Property

    Private _Controlador_Financeiro As Classe_Movimento_Saida_Financeiro

    ''' <summary>The finance of the sale (its receivable accounts), read again when the movement's financial order changes.</summary>
    Public ReadOnly Property Controlador_Financeiro As Classe_Movimento_Saida_Financeiro
        Get
            Dim Ordem_Financeiro As Integer = If(Linha Is Nothing, 0, Linha.Ordem_Financeiro)
            If _Controlador_Financeiro Is Nothing OrElse _Controlador_Financeiro.Ordem_Financeiro <> Ordem_Financeiro Then
                _Controlador_Financeiro = New Classe_Movimento_Saida_Financeiro(Ordem_Financeiro)
            End If
            Return _Controlador_Financeiro
        End Get
    End Property

#Region "Troca simplificada"

    Private ReadOnly _Controladores_Entrada As New List(Of Classe_Entrada_Tela_Troca_Simplificada)
    Private _Valor_Total_Produtos_Trocados As Decimal
    Private _Quantidade_Total_Produtos_Trocados As Decimal

    ''' <summary>The returns of the simple exchange, one entry movement per referenced document.</summary>
    Public ReadOnly Property Controladores_Entrada As List(Of Classe_Entrada_Tela_Troca_Simplificada)
        Get
            Return _Controladores_Entrada
        End Get
    End Property

    ''' <summary>The items the customer gives back (of every return, deleted ones left out).</summary>
    Public ReadOnly Property Lista_Prod_Serv_Devolvidos As List(Of Movimento_Item)
        Get
            Return _Controladores_Entrada.SelectMany(Function(C) C.Controlador_Itens.Lista_Sem_Excluidos).ToList
        End Get
    End Property

    ''' <summary>The value of the items given back (worked out by Calcular_Valor_Produtos_Trocados).</summary>
    Public ReadOnly Property Valor_Total_Produtos_Trocados As Decimal
        Get
            Return _Valor_Total_Produtos_Trocados
        End Get
    End Property

    ''' <summary>The quantity of the items given back (worked out by Calcular_Valor_Produtos_Trocados).</summary>
    Public ReadOnly Property Quantidade_Total_Produtos_Trocados As Decimal
        Get
            Return _Quantidade_Total_Produtos_Trocados
        End Get
    End Property

    ''' <summary>The most decimals a quantity of the items given back may have.</summary>
    Public ReadOnly Property Maximo_Casas_Decimais_Produtos_Trocados As Integer
        Get
            Dim Itens = Lista_Prod_Serv_Devolvidos
            If Itens.Count = 0 Then Return 0
            Return Itens.Max(Function(I) I.Linha_Banco_Dados.Qtde_Fracionada_Casas_Decimais)
        End Get
    End Property

    ''' <summary>
    ''' Totals each return and the items given back (their value with discount, and quantity); the goods of the returns
    ''' written with the sale (Entradas_Gravar_Com_Venda) pay for it in its receipt (Valor_Produtos_Trocados).
    ''' </summary>
    Public Sub Calcular_Valor_Produtos_Trocados()
        For Each Controlador In _Controladores_Entrada
            Controlador.Calcula_Campos_Totalizadores(Nothing)
        Next
        Dim Totais = Totalizar_Trocados(Lista_Prod_Serv_Devolvidos)
        _Valor_Total_Produtos_Trocados = Totais.Valor
        _Quantidade_Total_Produtos_Trocados = Totais.Quantidade
        Controlador_Formas_Recebimento_Pagamento.Valor_Produtos_Trocados =
            Totalizar_Trocados(_Controladores_Entrada.Where(Function(C) C.Confirmado OrElse C.Linha.Ordem <> 0).SelectMany(Function(C) C.Controlador_Itens.Lista_Sem_Excluidos)).Valor
        Envia_Propriedade_Alterada("Valor_Total_Produtos_Trocados")
        Envia_Propriedade_Alterada("Quantidade_Total_Produtos_Trocados")
    End Sub

    ''' <summary>
    ''' Confirms with the sale the returns of its exchange that hold items given back (the exchange's Confirmar): their value
    ''' counts in the sale's receipt and they are written with it (Entradas_Gravar_Com_Venda).
    ''' </summary>
    Public Sub Confirmar_Troca()
        For Each Controlador_Entrada In _Controladores_Entrada
            Controlador_Entrada.Confirmado = Controlador_Entrada.Controlador_Itens.Lista_Sem_Excluidos.Count > 0
        Next
        Calcular_Valor_Produtos_Trocados()
    End Sub

    ''' <summary>The value (with discount) and the quantity of items given back.</summary>
    Public Shared Function Totalizar_Trocados(Itens As IEnumerable(Of Movimento_Item)) As (Valor As Decimal, Quantidade As Decimal)
        Return (Itens.Sum(Function(I) I.Preco_Total_Com_Desconto), Itens.Sum(Function(I) I.Quantidade))
    End Function

    ''' <summary>The sale items given back in this exchange (by the sale item's key), with the return item each became.</summary>
    Private ReadOnly _Itens_Devolvidos As New Dictionary(Of Integer, Movimento_Item)

    ''' <summary>
    ''' Adds the items of a sale the customer gives back to the exchange: each comes in as an item of
    ''' the return that refers to its sale (one return per sale, with the screen's entry operation of
    ''' the exchange, whose CFOP and taxes it takes). An item already given back in this exchange is refused. Returns "" when every
    ''' item came in, else the message to show.
    ''' </summary>
    Public Function Adicionar_Prod_Serv_Troca_Simplificada(Itens As IEnumerable(Of Movimento_Item_Saida)) As String
        Dim Lista = Itens.Where(Function(I) Not I.Linha_Banco_Dados.Linha_Excluida).ToList()
        If Lista.Count = 0 Then Return "Nenhum produto para devolver."
        Dim Repetido = Lista.FirstOrDefault(Function(I) Ja_Devolvido(I.Linha_Banco_Dados.Ordem))
        If Repetido IsNot Nothing Then
            Return "O produto " & Repetido.Linha_Banco_Dados.Codigo & " - " & Repetido.Linha_Banco_Dados.Nome & " já foi devolvido nesta troca."
        End If
        For Each Da_Saida In Lista.GroupBy(Function(I) I.Linha_Banco_Dados.Ordem_Movimento)
            Dim Entrada = Entrada_Da_Saida(Da_Saida.Key)
            For Each Item In Da_Saida
                Dim Devolvido = Entrada.Copia_Item(Item, Outra_Operacao:=True)
                Entrada.Controlador_Itens.Lista_Adiciona_Linha(Devolvido)
                If Item.Linha_Banco_Dados.Ordem <> 0 Then _Itens_Devolvidos(Item.Linha_Banco_Dados.Ordem) = Devolvido
            Next
        Next
        Calcular_Valor_Produtos_Trocados()
        Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
        Envia_Propriedade_Alterada("Maximo_Casas_Decimais_Produtos_Trocados")
        Return ""
    End Function

    ''' <summary>
    ''' The returns of the exchange written with its sale: those confirmed in the exchange and those written before (one
    ''' neither confirmed nor written stays out), each keeping the sale (Ordem_Movimento_Troca). Once the sale's stock is
    ''' effected, the products of a return whose operation moves stock count in the stock too, as Efetiva_Estoque effects a
    ''' movement (Marcar_Estoque_Efetivado).
    ''' </summary>
    Public Shared Function Entradas_Gravar_Com_Venda(Venda As Movimento, Entradas As IEnumerable(Of Classe_Entrada_Tela_Troca_Simplificada)) As List(Of Classe_Entrada_Tela_Troca_Simplificada)
        Dim Gravar = Entradas.Where(Function(C) C.Confirmado OrElse C.Linha.Ordem <> 0).ToList()
        For Each Entrada In Gravar
            Entrada.Linha.Ordem_Movimento_Troca = Venda.Ordem
        Next
        For Each Entrada In Gravar.Where(Function(C) Venda.Efetivado_Estoque.GetValueOrDefault() AndAlso Not C.Linha.Efetivado_Estoque.GetValueOrDefault() AndAlso
                                             (C.Controlador_Operacoes.Linha Is Nothing OrElse C.Controlador_Operacoes.Linha.Ordem = 0 OrElse C.Controlador_Operacoes.Linha.Movimenta_Estoque <> 0))
            Marcar_Estoque_Efetivado(Entrada.Linha, Entrada.Controlador_Itens.Lista_Produtos_Sem_Excluidos, True)
        Next
        Return Gravar
    End Function

    ''' <summary>A new sale starts with no exchange nor service order imported: the returns and orders of the sale before stay with it.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Limpar_Troca_OS()
    End Sub

    ''' <summary>Another sale read (the search, the side list, its number) starts, as a new one, with none of the sale before; the same sale read again keeps them.</summary>
    Public Overrides Function Acha1(Ordem As Long, Optional Incluir As String() = Nothing, Optional Novo_Contexto As Boolean = False) As Boolean
        Dim Ordem_Lida = If(Linha Is Nothing, 0, Linha.Ordem)
        If Not MyBase.Acha1(Ordem, Incluir, Novo_Contexto) Then Return False
        If Linha.Ordem <> Ordem_Lida Then Limpar_Troca_OS()
        Return True
    End Function

    Private Sub Limpar_Troca_OS()
        _Controladores_Entrada.Clear()
        _Itens_Devolvidos.Clear()
        _OS_Importadas_Pendentes.Clear()
        Calcular_Valor_Produtos_Trocados()
        Envia_Propriedade_Alterada("Lista_Prod_Serv_Devolvidos")
    End Sub

    ''' <summary>Whether the sale item of the key was given back in this exchange (and not removed from it since).</summary>
    Private Function Ja_Devolvido(Ordem_Item As Integer) As Boolean
        Dim Devolvido As Movimento_Item = Nothing
        Return Ordem_Item <> 0 AndAlso _Itens_Devolvidos.TryGetValue(Ordem_Item, Devolvido) AndAlso Devolvido.Controlador_Movimento_Item.Lista_Sem_Excluidos.Contains(Devolvido)
    End Function

    ''' <summary>The return of the exchange that refers to the sale of the key, started when there is none yet.</summary>
    Private Function Entrada_Da_Saida(Ordem_Saida As Integer) As Classe_Entrada_Tela_Troca_Simplificada
        Dim Entrada = _Controladores_Entrada.FirstOrDefault(Function(C) C.Linha IsNot Nothing AndAlso C.Linha.Ordem_Movimento_Referenciado.GetValueOrDefault() = Ordem_Saida)
        If Entrada IsNot Nothing Then Return Entrada
        Entrada = New Classe_Entrada_Tela_Troca_Simplificada
        Entrada.Nova_Linha()
        Entrada.Linha.Ordem_Movimento_Referenciado = Ordem_Saida
        Entrada.Linha.Finalidade = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Finalidade_NFe.NF_Devolucao))
        If Linha IsNot Nothing Then Entrada.Linha.Ordem_Cli_For = Linha.Ordem_Cli_For
        Dim Operacao = Configuracoes_Movimento.OPERACAO_ENTRADA_TROCA_SIMPLIFICADA
        If Operacao <> 0 Then Entrada.Controlador_Operacoes.Acha1_Movimento_Ordem(Operacao)
        _Controladores_Entrada.Add(Entrada)
        Return Entrada
    End Function

#End Region

#Region "Mudar operação"
    ''' <summary>What changing a sale's operation by copy gave: the movement, the items left out with why, the new service order's number (0: none).</summary>
    Public Class Retorno_Copia_Saida
        Public Property Movimento As Movimento
        Public Property Lista_Itens_Nao_Adicionados As New Dictionary(Of Movimento_Item, Exception)
        Public Property Sequencia_Nova_OS As Integer
    End Class

    ''' <summary>
    ''' Changes the sale's operation to the one given (the employee must be allowed to use it),
    ''' carrying over the items that still pass their validation under it; the others are taken out
    ''' of the sale and returned with the reason, and the sale is totalled again.
    ''' </summary>
    Public Function Mudar_Operacao(Operacao As Operacoes) As Task(Of Retorno_Copia_Saida)
        Verificar_Operacao_Liberada_Funcionario(Operacao.Ordem)
        If Not Controlador_Operacoes.Acha1_Movimento_Ordem(Operacao.Ordem) Then
            Throw New Campo_Incorreto("Operação", "A operação '" & Operacao.Nome & "' não é uma operação de " & Entrada_Saida_Minusculo & ".")
        End If
        Dim Retorno As New Retorno_Copia_Saida With {.Movimento = Linha}
        For Each Recusado In Controlador_Itens.Validar_Itens()
            Controlador_Itens.Marca_Linha_Excluida(Recusado.Key)
            Retorno.Lista_Itens_Nao_Adicionados.Add(Recusado.Key, Recusado.Value)
        Next
        Calcula_Campos_Totalizadores(Nothing)
        Trocou_Operacao = True
        Movimento_Alterado = True
        Avisar_Operacao_Trocada()
        Return Task.FromResult(Retorno)
    End Function
#End Region

#Region "Desefetivar"
    ''' <summary>
    ''' Undoes the sale's effect on stock: its products stop counting in the stock and the sale is
    ''' written marked as reversed, and so are the returns of its simple exchange (Entradas_Da_Troca): their goods
    ''' leave the stock again. With Confirmar the screen is asked first (Confirmar_Desefetivacao);
    ''' a sale whose stock is not effected is left as it is.
    ''' </summary>
    Public Async Function Desefetivar_Movimento(Confirmar As Boolean) As Task
        If Linha Is Nothing OrElse Not Linha.Efetivado_Estoque.GetValueOrDefault() Then Return
        If Confirmar AndAlso Not Confirmar_Desefetivar() Then Return
        Dim Desefetivado_Antes = Linha.Desefetivado_Estoque
        Linha.Desefetivado_Estoque = True
        If Not Await Efetiva_Estoque(True, False) Then
            Linha.Desefetivado_Estoque = Desefetivado_Antes
            Return
        End If
        Dim Ordens As List(Of Integer)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Ordens = Entradas_Da_Troca(Linha.Ordem, Contexto.Set(Of Movimento)().AsNoTracking())
        End Using
        For Each Ordem In Ordens
            Dim Entrada As New Classe_Entrada_Tela_Troca_Simplificada
            If Not Entrada.Acha1(CLng(Ordem)) Then Continue For
            Entrada.Linha.Desefetivado_Estoque = True
            Await Entrada.Efetiva_Estoque(True, False)
        Next
    End Function

    ''' <summary>The returns of the sale Ordem_Venda's simple exchange whose goods count in the stock (those its undoing undoes).</summary>
    Public Shared Function Entradas_Da_Troca(Ordem_Venda As Integer, Movimentos As IQueryable(Of Movimento)) As List(Of Integer)
        Return Movimentos.Where(Function(M) M.Ordem_Movimento_Troca = Ordem_Venda AndAlso Ordem_Venda <> 0 AndAlso M.Efetivado_Estoque.HasValue AndAlso M.Efetivado_Estoque.Value).Select(Function(M) M.Ordem).ToList()
    End Function
#End Region

#Region "Ordens de serviço importadas"
    ''' <summary>The service orders imported into the sale and not yet written with it.</summary>
    Private ReadOnly _OS_Importadas_Pendentes As New List(Of Integer)

    ''' <summary>
    ''' Imports the items of the service order (its products and services not deleted) into the sale,
    ''' which takes its customer when it has none; when at least one of its items came in, the order is kept as imported
    ''' into the sale when the sale is written. Returns the items refused, with why.
    ''' </summary>
    Public Function Importar_Itens_Ordem_Servico(Controlador_OS As Classe_Saida_Tela_Ordem_Servico) As Dictionary(Of Movimento_Item, Exception)
        Dim Itens = Controlador_OS.Controlador_Itens.Lista_Sem_Excluidos.ToList()
        Dim Erros = Importar_Itens(Itens, Controlador_OS.Controlador_Cli_For.Linha)
        Dim OS = Controlador_OS.Controlador_Movimento_Ordem_Servico.Linha
        If Erros.Count < Itens.Count AndAlso OS IsNot Nothing AndAlso OS.Ordem <> 0 AndAlso Not _OS_Importadas_Pendentes.Contains(OS.Ordem) Then _OS_Importadas_Pendentes.Add(OS.Ordem)
        Return Erros
    End Function

    ''' <summary>Whether the service order (its key) was imported into the sale and waits for the sale to be written to count as imported.</summary>
    Public Function OS_Importada_Pendente(Ordem_OS As Integer) As Boolean
        Return _OS_Importadas_Pendentes.Contains(Ordem_OS)
    End Function

    ''' <summary>
    ''' Writes the sale; once written, the returns of its exchange are written with it (Entradas_Gravar_Com_Venda) and
    ''' the service orders imported into it are kept as imported.
    ''' </summary>
    Public Overrides Sub Gravar_Linha()
        If _Controladores_Entrada.Count > 0 Then Controlador_Formas_Recebimento_Pagamento.Ordem_Plano_Contas3_Troca = Configuracoes_Movimento.PLANO_CONTAS_TROCA_SIMPLIFICADA
        Dim Erro As Exception = Nothing
        Dim Concluiu As Gravacao_ConcluidaEventHandler = Sub(ex) Erro = ex
        AddHandler Gravacao_Concluida, Concluiu
        Try
            MyBase.Gravar_Linha()
        Finally
            RemoveHandler Gravacao_Concluida, Concluiu
        End Try
        If Erro IsNot Nothing OrElse Linha Is Nothing OrElse Linha.Ordem = 0 Then Exit Sub
        For Each Entrada In Entradas_Gravar_Com_Venda(Linha, _Controladores_Entrada)
            Entrada.Gravar()
        Next
        If _OS_Importadas_Pendentes.Count = 0 Then Exit Sub
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            For Each Ordem_OS In _OS_Importadas_Pendentes
                Contexto.Set(Of Movimento_Ordem_Servico_Importada)().Add(New Movimento_Ordem_Servico_Importada With {.Ordem_Movimento_Ordem_Servico = Ordem_OS, .Ordem_Movimento = Linha.Ordem})
            Next
            Contexto.SaveChanges()
        End Using
        _OS_Importadas_Pendentes.Clear()
    End Sub

    ''' <summary>The numbers of the service orders imported into the sale (written ones and those waiting for the sale to be written).</summary>
    Public Function Retornar_Numero_OS_Ja_Importada() As Task(Of IEnumerable(Of Integer))
        Dim Ordem_Movimento = If(Linha Is Nothing, 0, Linha.Ordem)
        Dim Pendentes = _OS_Importadas_Pendentes.ToList()
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Dim Ordens = Contexto.Set(Of Movimento_Ordem_Servico_Importada)().Where(Function(I) Ordem_Movimento <> 0 AndAlso I.Ordem_Movimento = Ordem_Movimento).
                                 Select(Function(I) I.Ordem_Movimento_Ordem_Servico).ToList().Union(Pendentes).ToList()
            Dim Numeros = Contexto.Set(Of Movimento_Ordem_Servico)().Where(Function(O) Ordens.Contains(O.Ordem)).
                                  Select(Function(O) New With {O.Ordem, O.Numero}).ToList()
            Return Task.FromResult(Of IEnumerable(Of Integer))(Numeros.Select(Function(O) Numero_OS(O.Numero, O.Ordem)).OrderBy(Function(N) N).ToList())
        End Using
    End Function

    ''' <summary>The number of a service order (its key when the number is not a whole number).</summary>
    Public Shared Function Numero_OS(Numero As String, Ordem As Integer) As Integer
        Dim Valor As Integer
        Return If(Integer.TryParse(If(Numero, "").Trim(), Valor), Valor, Ordem)
    End Function
#End Region

#Region "Arquivo de transferência"
    ''' <summary>
    ''' Writes the sale (a transfer to another branch) into the transfer file given, with its items not
    ''' deleted; the receiving branch's entry reads it (Classe_Movimento_Entrada_Tela_Entrada).
    ''' </summary>
    Public Sub Gerar_Arquivo_Transferencia(File_Name As String)
        Arquivo_Transferencia.De_Movimento(Linha, Controlador_Itens.Lista_Sem_Excluidos).Gravar(File_Name)
    End Sub
#End Region

#Region "Balança"
    ''' <summary>
    ''' Reads the weight on this computer's scale (Classe_Configuracoes_Balanca) as the quantity of the
    ''' item being entered; the scale's refusal (unstable, negative, no answer) is thrown with its message.
    ''' </summary>
    Public Sub Pesar_Balanca()
        If Controlador_Itens.Linha Is Nothing Then Exit Sub
        Controlador_Itens.Linha.Quantidade = New Classe_Configuracoes_Balanca().Testar_Balanca()
    End Sub
#End Region

#Region "Carga tributária"
    ''' <summary>
    ''' The products of the sale's items ("code - name") that have no tax burden: it is looked up by the
    ''' product's NCM (by the NBS for a service), so one without it has none.
    ''' </summary>
    Public Function Verificar_Itens_Sem_Carga_Tributaria() As IEnumerable(Of String)
        Dim Ordens = Controlador_Itens.Lista_Sem_Excluidos.Select(Function(I) I.Linha_Banco_Dados.Ordem_Prod_Serv.GetValueOrDefault()).Where(Function(O) O <> 0).Distinct().ToList()
        If Ordens.Count = 0 Then Return New List(Of String)
        Dim Servico = CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipos_Prod_Serv.Servico))
        Using Contexto As New S9DbContext(S9DbContext.Conexao)
            Return Contexto.Set(Of Prod_Serv)().Where(Function(P) Ordens.Contains(P.Ordem) AndAlso If(P.Tipo = Servico, P.Ordem_NBS, P.Ordem_NCM) = 0).
                            OrderBy(Function(P) P.Nome).ToList().Select(Function(P) P.Codigo & " - " & P.Nome).ToList()
        End Using
    End Function
#End Region

#Region "Sinal"
    ''' <summary>The value of the customer's credit (deposit) made for this sale (Ordem_Credito_Cli_For; 0: none).</summary>
    Public ReadOnly Property Valor_Sinal_Cliente As Decimal
        Get
            If Linha Is Nothing OrElse Linha.Ordem_Credito_Cli_For = 0 Then Return 0D
            Dim Ordem_Credito = Linha.Ordem_Credito_Cli_For
            Using Contexto As New S9DbContext(S9DbContext.Conexao)
                Return If((From V In Contexto.Set(Of View_Financeiro_Credito)()
                           Join C In Contexto.Set(Of Financeiro_Contas)() On V.Ordem_Financeiro_Contas Equals C.Ordem
                           Where V.Ordem = Ordem_Credito
                           Select CType(C.Valor_Total, Decimal?)).Sum(), 0D)
            End Using
        End Get
    End Property
#End Region

#Region "Copiar saída"
    ''' <summary>
    ''' Copies the sale into a new sale, not written yet, of the operation given (the employee must be
    ''' allowed to use it): the customer, salespeople, price table, notes and the items that pass their
    ''' validation under it carry over. Apagar_Orcamento deletes the quote copied from (Orcamento: the
    ''' sale copied is a quote). Returns Nothing when done, else why it was not (or which items stayed out).
    ''' </summary>
    Public Function Efetua_Copia_Saida(Operacao As Operacoes, Orcamento As Boolean, Apagar_Orcamento As Boolean) As Task(Of JaltaRio_Funcoes.JaltaRioStatus)
        If Operacao Is Nothing Then Return Task.FromResult(New JaltaRio_Funcoes.JaltaRioStatus("A operação escolhida não foi encontrada."))
        If Linha Is Nothing OrElse Linha_Nova Then Return Task.FromResult(New JaltaRio_Funcoes.JaltaRioStatus("Encontre ou grave uma " & Entrada_Saida_Minusculo & "."))
        Try
            Verificar_Operacao_Liberada_Funcionario(Operacao.Ordem)
            Dim Origem = Linha
            Dim Itens = Controlador_Itens.Lista_Sem_Excluidos.ToList()
            Nova_Linha()
            JaltaRio_Funcoes.Objetos.Transfere_Dados(Origem, Linha, Nothing, Campos_Copiados_Saida, True)
            If Not Controlador_Operacoes.Acha1_Movimento_Ordem(Operacao.Ordem) Then
                Throw New Campo_Incorreto("Operação", "A operação '" & Operacao.Nome & "' não é uma operação de " & Entrada_Saida_Minusculo & ".")
            End If
            Inicia_Cli_For(Origem.Ordem_Cli_For)
            Dim Recusados = Importar_Itens(Itens, Nothing)
            Ler_Vendedores_Comissionado() : Iniciar_Proximo_Item()
            If Orcamento AndAlso Apagar_Orcamento Then
                Dim Controlador_Orcamento As New Classe_Movimento_Saida_Tela_Saida(True)
                If Controlador_Orcamento.Acha1(CLng(Origem.Ordem)) Then Controlador_Orcamento.Apagar_Linha()
            End If
            Trocou_Operacao = True
            Movimento_Alterado = True
            Avisar_Operacao_Trocada()
            If Recusados.Count = 0 Then Return Task.FromResult(Of JaltaRio_Funcoes.JaltaRioStatus)(Nothing)
            Return Task.FromResult(New JaltaRio_Funcoes.JaltaRioStatus("Itens não copiados:" & vbCrLf &
                String.Join(vbCrLf, Recusados.Select(Function(R) R.Key.Linha_Banco_Dados.Codigo & " - " & R.Key.Linha_Banco_Dados.Nome & ": " & R.Value.Message))))
        Catch ex As Exception
            Return Task.FromResult(New JaltaRio_Funcoes.JaltaRioStatus(ex.Message))
        End Try
    End Function

    ''' <summary>The fields of a sale its copy keeps.</summary>
    Public Shared ReadOnly Property Campos_Copiados_Saida As String() = {"Ordem_Cli_For", "Ordem_Vendedor1", "Ordem_Vendedor2", "Ordem_Comissionado", "Ordem_Tabela_Preco",
                                                                         "Observacao", "Observacao_Fiscal", "Modelo_Nota", "Indicador_Presencial", "Natureza_Movimento", "Finalidade"}
#End Region

#Region "Preço em outra tabela"
    ''' <summary>The security context of this controller's work: its workflow is named by Identificador_WorkFlow.</summary>
    Public ReadOnly _Seguranca As New Seguranca_WorkFlow

    ''' <summary>
    ''' The most installments a sale may be divided into: the sale screen's setting (PARCELAMENTO_QUANTIDADE_MAXIMA_PARCELAS,
    ''' 0: no limit). No register holds limits per payment species or workflow, so those given select nothing.
    ''' </summary>
    Public Function Retorna_Limite_Parcelas(Especie_ID As Guid, Identificador_WorkFlow As Guid) As Integer
        Return Configuracoes_Movimento.PARCELAMENTO_QUANTIDADE_MAXIMA_PARCELAS
    End Function

    ''' <summary>
    ''' The least value of an installment of a sale: the sale screen's setting (PARCELAMENTO_VALOR_MINIMO_PARCELA, 0: no
    ''' minimum). As for the limit, no register holds minimums per payment species or workflow.
    ''' </summary>
    Public Function Retorna_Valor_Minimo_Parcelas(Especie_ID As Guid, Identificador_WorkFlow As Guid) As Decimal
        Return Configuracoes_Movimento.PARCELAMENTO_VALOR_MINIMO_PARCELA
    End Function

    ''' <summary>
    ''' Sends the sales still pending in the offline database to the main one. Without the offline database in use
    ''' nothing is pending. No sync of the offline database to the main one exists in this program: working on the
    ''' offline database, the result says that its sales were not sent, and they stay there.
    ''' </summary>
    Public Function Sincronizar_Gravar_Linhas_Pendentes_Base_Offline_Async() As Task(Of Retorno_Sincronizacao)
        Dim Retorno As New Retorno_Sincronizacao
        If S9_Ambiente.Ambiente.Sistema.Instancia.Utilizando_Base_Offline Then
            Retorno.Mensagens.Add(New Retorno_Sincronizacao.Mensagem_Sincronizacao("As vendas da base de dados offline não foram enviadas à base principal.",
                                                                                   E_CodMensagem_Sincronizar.Base_Offline_Nao_Sincronizada))
        End If
        Return Task.FromResult(Retorno)
    End Function

    ''' <summary>
    ''' Whether a total may be divided into the installments given: not more than the limit (0: no limit) and, with a
    ''' minimum value, no installment below it. Otherwise Mensagem says which rule failed.
    ''' </summary>
    Public Function Valida_Limite_Parcelas(Quantidade_Parcelas As Integer, Limite_Parcelas As Integer, Valor_Total As Decimal,
                                           Valor_Minimo_Parcelas As Decimal, ByRef Mensagem As String) As Boolean
        Mensagem = ""
        If Quantidade_Parcelas <= 0 Then Return True
        If Limite_Parcelas > 0 AndAlso Quantidade_Parcelas > Limite_Parcelas Then
            Mensagem = "O limite de parcelas é de " & Limite_Parcelas & "."
            Return False
        End If
        If Valor_Minimo_Parcelas > 0 AndAlso Valor_Total / Quantidade_Parcelas < Valor_Minimo_Parcelas Then
            Mensagem = "O valor mínimo da parcela é de " & Valor_Minimo_Parcelas.ToString("N2") & "."
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The sale read becomes a new sale, not written yet, of the same operation with its customer, salespeople, price
    ''' table, notes and items (as new items; those that no longer pass their validation stay out and are returned with why).
    ''' </summary>
    Public Function Nova_Linha_Itens() As Dictionary(Of Movimento_Item, Exception)
        If Linha Is Nothing Then Return New Dictionary(Of Movimento_Item, Exception)
        Dim Origem = Linha
        Dim Itens = Controlador_Itens.Lista_Sem_Excluidos.ToList()
        Dim Ordem_Operacao = If(Controlador_Operacoes.Linha Is Nothing, 0, Controlador_Operacoes.Linha.Ordem)
        Nova_Linha()
        JaltaRio_Funcoes.Objetos.Transfere_Dados(Origem, Linha, Nothing, Campos_Copiados_Saida, True)
        If Ordem_Operacao <> 0 Then Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao)
        Inicia_Cli_For(Origem.Ordem_Cli_For)
        Dim Recusados = Importar_Itens(Itens, Nothing)
        Ler_Vendedores_Comissionado() : Iniciar_Proximo_Item()
        Return Recusados
    End Function
#End Region

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Saida
        End Get
    End Property

#Region "Documentos fiscais da saída"
    ''' <summary>
    ''' Checks the consumer sale note (model 02) typed for the sale: its date of issue, series and number are required
    ''' (Campo_Obrigatorio_Branco "Data Emissão Consumidor", "Série Consumidor", "Nota Consumidor").
    ''' </summary>
    Public Sub Validar_Dados_Nota_Consumidor()
        If Controlador_Documentos_Fiscais.Nota_Consumidor Is Nothing Then Controlador_Documentos_Fiscais.Inicializa_Nota_Consumidor()
        Dim Nota = Controlador_Documentos_Fiscais.Nota_Consumidor
        If Nota.Data_Emissao.GetValueOrDefault() = Date.MinValue Then Throw New Campo_Obrigatorio_Branco("Data Emissão Consumidor")
        If String.IsNullOrWhiteSpace(Nota.Serie) Then Throw New Campo_Obrigatorio_Branco("Série Consumidor")
        If String.IsNullOrWhiteSpace(Nota.Numero) Then Throw New Campo_Obrigatorio_Branco("Nota Consumidor")
    End Sub

    ''' <summary>Writes the consumer sale note tied to the sale, which must be written already.</summary>
    Public Sub Gravar_Dados_Nota_Consumidor()
        If Linha Is Nothing OrElse Linha_Nova OrElse Linha.Ordem = 0 Then Throw New InvalidOperationException("Grave a saída antes de gravar a nota ao consumidor.")
        Controlador_Documentos_Fiscais.Gravar_Nota_Consumidor(Linha.Ordem)
    End Sub

    ''' <summary>
    ''' After a note of the sale was issued, writes its model and number in the description of the sale's accounts
    ''' (those of its financial order), so the accounts show the note they belong to.
    ''' </summary>
    Public Function Atualiza_Nota_Financeiro() As Task
        If Linha Is Nothing OrElse Linha.Ordem = 0 OrElse Linha.Ordem_Financeiro = 0 Then Return Task.CompletedTask
        Dim Ordem_Movimento = Linha.Ordem, Ordem_Financeiro = Linha.Ordem_Financeiro
        Return Task.Run(Sub()
                            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                                Dim Nota = Contexto.Set(Of Movimento_Documentos_Fiscais)().Where(Function(D) D.Ordem_Movimento = Ordem_Movimento AndAlso D.Numero <> "").
                                    OrderByDescending(Function(D) D.Ordem).FirstOrDefault()
                                If Nota Is Nothing Then Exit Sub
                                Dim Texto As String = If(String.IsNullOrEmpty(Nota.Descricao_Modelo_Fiscal), "Nota", Nota.Descricao_Modelo_Fiscal) & " nº " & Nota.Numero
                                For Each Conta In Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Pai = Ordem_Financeiro).ToList()
                                    If Not If(Conta.Descricao, "").Contains(Texto) Then Conta.Descricao = (If(Conta.Descricao, "") & " " & Texto).Trim()
                                Next
                                Contexto.SaveChanges()
                            End Using
                        End Sub)
    End Function
#End Region

End Class
