Imports S9_Utilitarios_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Classe_Dados
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento.Telas

''' <summary>
''' The movement of the purchase (entry) screen. Somente_Busca makes a controller used only to
''' search and read movements (to copy or import their items), not to enter one.
''' </summary>
Public Class Classe_Movimento_Entrada_Tela_Entrada
    Inherits Classe_Movimento(Of Movimento_Item_Entrada, Classe_Movimento_Item_Entrada_Tela_Entrada)

    Private ReadOnly _Somente_Busca As Boolean

    Public Sub New()
        Me.New(False)
    End Sub

    Public Sub New(Somente_Busca As Boolean)
        MyBase.New(Telas_Movimento.Entrada, New Classe_Movimento_Item_Entrada_Tela_Entrada)
        _Somente_Busca = Somente_Busca
    End Sub

    ''' <summary>True for a controller used only to search movements.</summary>
    Public ReadOnly Property Somente_Busca As Boolean
        Get
            Return _Somente_Busca
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Configuracoes_Tela_Entrada
    End Function

    Protected Overrides Function Criar_Permissoes() As Classe_Movimento_Saidas_Permissoes_Func
        Return New Classe_movimento_Entrada_Permissoes_Func
    End Function

    ''' <summary>The current employee's permissions on the purchase screen.</summary>
    Public ReadOnly Property Controlador_Permissoes As Classe_movimento_Entrada_Permissoes_Func
        Get
            Return DirectCast(Permissoes_Movimento, Classe_movimento_Entrada_Permissoes_Func)
        End Get
    End Property

    Private _Controlador_Formas_Recebimento_Pagamento_Frete As Classe_Formas_Recebimento_Pagamento_v2

    ''' <summary>
    ''' The payment of the freight paid apart from the purchase (Linha.Frete_Valor_Separado_Somado):
    ''' a payable to the customer/supplier of the delivery's carrier, kept apart from the purchase's own payment. A payment
    ''' not yet written whose account is no longer the carrier's customer and the freight value shown is dropped for a new one.
    ''' </summary>
    Public ReadOnly Property Controlador_Formas_Recebimento_Pagamento_Frete As Classe_Formas_Recebimento_Pagamento_v2
        Get
            Dim Formas = _Controlador_Formas_Recebimento_Pagamento_Frete
            Dim Transportadora = CInt(If(Controlador_Movimento_Entrega.Detalhe_Transportadora.Valor_Adicional, 0))
            Dim Valor = If(Linha Is Nothing, 0D, Linha.Frete_Valor_Separado_Somado)
            If Formas Is Nothing OrElse Formas.Linha.Ordem = 0 AndAlso
               (Formas.Total_Contas <> Valor OrElse Formas.Lista_Informacoes_Contas.Any(Function(C) C.Ordem_Cli_For <> Transportadora)) Then
                _Controlador_Formas_Recebimento_Pagamento_Frete = New Classe_Formas_Recebimento_Pagamento_v2(
                    Financeiro.Pagar_Receber.Pagar, Financeiro.Tela_De_Origem.Entradas, Transportadora,
                    If(Linha Is Nothing, 0, Linha.Ordem_Filial), Valor)
            End If
            Return _Controlador_Formas_Recebimento_Pagamento_Frete
        End Get
    End Property

    ''' <summary>
    ''' The freight paid apart (Com_CIF) or with the receipt (Pago_Junto) with its payment informed and not yet written (no
    ''' "who pays" chosen: none): its payment is written and each form becomes a payable to the carrier (Adicionar_Formas_Contas) of the freight's description and chart of accounts
    ''' (PLANO_DE_CONTAS_FRETE_PADRAO), related to the entry's own accounts (Ordem_Financeiro_Relacao), as the accounts screen
    ''' finds the movement of a freight account (Localiza_Movimento_Frete).
    ''' </summary>
    Protected Overrides Sub Gravar_Pagamento_Frete()
        Dim Formas = _Controlador_Formas_Recebimento_Pagamento_Frete
        If Formas Is Nothing OrElse Formas IsNot Controlador_Formas_Recebimento_Pagamento_Frete OrElse Formas.Linha.Ordem <> 0 OrElse Linha.Frete_Valor_Separado_Somado = 0 OrElse
           Not {CStr(Tipo_Recebimento_Frete.Com_CIF), CStr(Tipo_Recebimento_Frete.Pago_Junto)}.Contains(Linha.Tipo_Recebimento_Frete_Enum) Then Exit Sub
        Formas.Confirmar_Recebimento(False)
        Dim Data = If(Formas.Linha.Data, Date.Today)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID), Transacao = Contexto.Database.BeginTransaction()
            Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Add(Formas.Linha)
            Contexto.SaveChanges()
            For Each Conta In Formas.Adicionar_Formas_Contas(Contexto, Linha.Frete_Descricao_Conta, Linha.Ordem_Filial, Configuracoes_Movimento.PLANO_DE_CONTAS_FRETE_PADRAO,
                                                           0, 0, Data, Financeiro.Tela_De_Origem.A_Pagar_Manual)
                Conta.Ordem_Financeiro_Relacao = Linha.Ordem_Financeiro
            Next
            Contexto.SaveChanges()
            Formas.Gravar_Lancamentos(Contexto, Formas.Linha.Ordem_Cli_For, Linha.Ordem_Filial, Data, Linha.Frete_Descricao_Conta)
            Contexto.SaveChanges()
            Transacao.Commit()
        End Using
        Formas.Ocorreu_Alteracao = False
    End Sub

    Public Overrides ReadOnly Property Entrada_Saida_Enum As Tipos_Operacao
        Get
            Return Tipos_Operacao.Entrada
        End Get
    End Property

    ''' <summary>Whether the entry is the return of a simple exchange (made by Classe_Entrada_Tela_Troca_Simplificada).</summary>
    Public Overridable Function Entrada_Geraada_Atraves_Troca_Simplificada() As Boolean
        Return False
    End Function

    ''' <summary>The settings of the purchase screen.</summary>
    Public ReadOnly Property Configuracao As Classe_Configuracoes_Tela_Entrada
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Configuracoes_Tela_Entrada)
        End Get
    End Property

    Private _Controlador_Custo_Venda As Classe_Tela_Calculo_Custo_Venda_Entrada

    ''' <summary>The cost and sale calculation of the purchase's items.</summary>
    Public ReadOnly Property Controlador_Custo_Venda As Classe_Tela_Calculo_Custo_Venda_Entrada
        Get
            If _Controlador_Custo_Venda Is Nothing Then _Controlador_Custo_Venda = New Classe_Tela_Calculo_Custo_Venda_Entrada(Me)
            Return _Controlador_Custo_Venda
        End Get
    End Property

#Region "Copiar"
    ''' <summary>
    ''' What copying an entry gave: the new entry's controller (Movimento), and Falha when the copy is not
    ''' whole: the source no longer exists (no Movimento), the operation was refused or items were left out
    ''' (listed with why).
    ''' </summary>
    Public Class Retorno_Copia_Entrada
        Public Property Movimento As Classe_Movimento_Entrada_Tela_Entrada
        Public Property Falha As Boolean
        Public Property Lista_Itens_Nao_Adicionados As New Dictionary(Of Movimento_Item, Exception)
    End Class

    ''' <summary>
    ''' Copies this entry into a new one of the operation given (0: none yet), in the same branch: the items
    ''' given (Nothing: all not deleted), each validated again (with Manter_Estoque_Efetivado keeping its stock effected,
    ''' Copia_Item), and with Copiar_Cli_For the supplier. With Gravar the new entry is written.
    ''' </summary>
    Public Function Copia_Entrada(Ordem_Operacao As Integer, Itens As IEnumerable(Of Movimento_Item), Copiar_Cli_For As Boolean, Gravar As Boolean,
                                  Optional Manter_Estoque_Efetivado As Boolean = False) As Retorno_Copia_Entrada
        Dim Retorno As New Retorno_Copia_Entrada
        If Not Linha_Nova Then
            Dim Ordem = Linha.Ordem
            Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                If Not Contexto.Set(Of Movimento)().Any(Function(M) M.Ordem = Ordem) Then
                    Retorno.Falha = True
                    Return Retorno
                End If
            End Using
        End If
        Dim Copia As New Classe_Movimento_Entrada_Tela_Entrada
        Copia.Nova_Linha()
        Copia.Linha.Ordem_Filial = Linha.Ordem_Filial
        If Copiar_Cli_For AndAlso Linha.Ordem_Cli_For <> 0 Then Copia.Inicia_Cli_For(Linha.Ordem_Cli_For)
        If Ordem_Operacao <> 0 AndAlso Not Copia.Controlador_Operacoes.Acha1_Movimento_Ordem(Ordem_Operacao) Then Retorno.Falha = True
        Retorno.Lista_Itens_Nao_Adicionados = Copia.Importar_Itens(If(Itens, Controlador_Itens.Lista_Sem_Excluidos), Nothing, Manter_Estoque_Efetivado)
        If Retorno.Lista_Itens_Nao_Adicionados.Count > 0 Then Retorno.Falha = True
        If Gravar Then Copia.Gravar_Linha()
        Retorno.Movimento = Copia
        Return Retorno
    End Function
#End Region

#Region "Nota de terceiro"
    ''' <summary>The kind of fiscal document of the supplier's own note (the note the goods came with).</summary>
    Public Const Tipo_Documento_Terceiro As String = "T"

    Private _Nota_Terceiro As Movimento_Documentos_Fiscais

    ''' <summary>The entry; a new or another entry reads its own supplier's note (Nota_Terceiro).</summary>
    Public Overrides Property Linha As Movimento
        Get
            Return MyBase.Linha
        End Get
        Set(value As Movimento)
            MyBase.Linha = value
            _Nota_Terceiro = Nothing
            _Controlador_Formas_Recebimento_Pagamento_Frete = Nothing
            Envia_Propriedade_Alterada("Nota_Terceiro")
        End Set
    End Property

    ''' <summary>Writes, with the entry, the supplier's note typed or imported for it when it has a number.</summary>
    Protected Overrides Sub Gravar_Documentos_Fiscais()
        MyBase.Gravar_Documentos_Fiscais()
        If _Nota_Terceiro IsNot Nothing AndAlso Not String.IsNullOrWhiteSpace(_Nota_Terceiro.Numero) Then Gravar_Dados_Nota_Terceiro(False)
    End Sub

    ''' <summary>
    ''' The supplier's note of the entry: number, series, model, access key and issue date (read with the entry); a note
    ''' typed before the entry was first written stays with it (another entry, or a new one, drops it: Linha).
    ''' </summary>
    Public ReadOnly Property Nota_Terceiro As Movimento_Documentos_Fiscais
        Get
            Dim Ordem_Movimento = If(Linha Is Nothing, 0, Linha.Ordem)
            If _Nota_Terceiro Is Nothing Then
                Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
                    _Nota_Terceiro = If(Contexto.Set(Of Movimento_Documentos_Fiscais)().AsNoTracking().FirstOrDefault(Function(D) D.Ordem_Movimento = Ordem_Movimento AndAlso D.Tipo_Documento = Tipo_Documento_Terceiro AndAlso Ordem_Movimento <> 0),
                                        New Movimento_Documentos_Fiscais With {.Ordem_Movimento = Ordem_Movimento, .Tipo_Documento = Tipo_Documento_Terceiro})
                End Using
            End If
            Return _Nota_Terceiro
        End Get
    End Property

    ''' <summary>
    ''' Writes the supplier's note of the written entry; with Validar the number and model are required, the
    ''' access key has 44 digits and agrees with the issue date, and the number is not in another entry of the supplier.
    ''' </summary>
    Public Sub Gravar_Dados_Nota_Terceiro(Validar As Boolean)
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Incorreto("Nota", "Grave a entrada antes de gravar a nota do fornecedor.")
        Dim Nota = Nota_Terceiro
        If Validar Then
            If String.IsNullOrWhiteSpace(Nota.Numero) Then Throw New Campo_Incorreto("Nota", "Informe o número da nota.")
            If String.IsNullOrWhiteSpace(Nota.Modelo) Then Throw New Campo_Obrigatorio_Branco("Modelo")
            If Nota.Data_Emissao Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data de Emissão")
            If Not String.IsNullOrWhiteSpace(Nota.Chave_Acesso) AndAlso Not Chave_Acesso_Valida(Nota.Chave_Acesso) Then Throw New Campo_Incorreto("Chave NF-e", "A chave de acesso deve ter 44 dígitos.")
            Dim Msg = Validar_Data_Emissao_Atraves_Chave_Nota_Terceiro()
            If Not String.IsNullOrEmpty(Msg) Then Throw New Campo_Incorreto("Data de Emissão", Msg)
            Verificar_Numero_Nota_Ja_Utilizado(Nota.Numero)
        End If
        Controlador_Documentos_Fiscais.Gravar_Documento(Nota, Linha.Ordem)
    End Sub

    ''' <summary>Whether the access key has its 44 digits.</summary>
    Public Shared Function Chave_Acesso_Valida(Chave As String) As Boolean
        Return Chave IsNot Nothing AndAlso Chave.Length = 44 AndAlso Chave.All(Function(C) Char.IsDigit(C))
    End Function

    ''' <summary>Why the issue date disagrees with the year and month the access key carries ("" when it agrees or either is missing).</summary>
    Public Function Validar_Data_Emissao_Atraves_Chave_Nota_Terceiro() As String
        Return Data_Emissao_Contra_Chave(Nota_Terceiro.Chave_Acesso, Nota_Terceiro.Data_Emissao)
    End Function

    ''' <summary>The check of Validar_Data_Emissao_Atraves_Chave_Nota_Terceiro: digits 3 to 6 of the key are the issue's year and month (YYMM).</summary>
    Public Shared Function Data_Emissao_Contra_Chave(Chave As String, Data_Emissao As Date?) As String
        If Data_Emissao Is Nothing OrElse Not Chave_Acesso_Valida(Chave) Then Return ""
        If Chave.Substring(2, 4) = Data_Emissao.Value.ToString("yyMM") Then Return ""
        Return "A data de emissão (" & Data_Emissao.Value.ToString("MM/yyyy") & ") não confere com a chave de acesso (" & Chave.Substring(4, 2) & "/20" & Chave.Substring(2, 2) & ")."
    End Function

    ''' <summary>Refuses (Campo_Incorreto on "Nota") a note number the supplier already has in another entry.</summary>
    Public Sub Verificar_Numero_Nota_Ja_Utilizado(Numero As String)
        If String.IsNullOrWhiteSpace(Numero) OrElse Linha Is Nothing OrElse Linha.Ordem_Cli_For = 0 Then Exit Sub
        Dim Ordem = Linha.Ordem, Fornecedor = Linha.Ordem_Cli_For, Serie = If(Nota_Terceiro.Serie, "")
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Outra = (From D In Contexto.Set(Of Movimento_Documentos_Fiscais)()
                         Join M In Contexto.Set(Of Movimento)() On D.Ordem_Movimento Equals M.Ordem
                         Where D.Tipo_Documento = Tipo_Documento_Terceiro AndAlso D.Numero = Numero AndAlso (D.Serie = Serie OrElse Serie = "") AndAlso
                               M.Ordem_Cli_For = Fornecedor AndAlso M.Ordem <> Ordem
                         Select M.Sequencia).ToList()
            If Outra.Count > 0 Then Throw New Campo_Incorreto("Nota", "A nota " & Numero & " deste fornecedor já foi lançada na entrada " & Outra.First() & ".")
        End Using
    End Sub
#End Region

#Region "Conta do fornecedor"
    ''' <summary>
    ''' Once the entry's own NF-e is sent, writes the entry's payment (its payables to the supplier) when it is not
    ''' effected yet, and marks the entry's financial part effected.
    ''' </summary>
    Public Shared Function Gera_Conta(Controlador As Classe_Movimento) As Task
        If Controlador Is Nothing OrElse Controlador.Linha Is Nothing OrElse Controlador.Linha.Ordem = 0 Then Return Task.CompletedTask
        If Controlador.Linha.Efetivado_Financeiro Then Return Task.CompletedTask
        Controlador.Controlador_Formas_Recebimento_Pagamento.Linha.Ordem_Movimento = Controlador.Linha.Ordem
        Controlador.Controlador_Formas_Recebimento_Pagamento.Gravar_Linha()
        Controlador.Linha.Ordem_Financeiro = Controlador.Controlador_Formas_Recebimento_Pagamento.Ordem_Financeiro
        Controlador.Linha.Efetivado_Financeiro = True
        Controlador.Gravar_Linha()
        Return Task.CompletedTask
    End Function
#End Region

#Region "Arquivo de transferência"
    ''' <summary>
    ''' Brings in the items of a transfer file (Arquivo_Transferencia, written by the sending branch) chosen by the
    ''' user, each validated as one typed; returns the items refused with why (Nothing when no file was chosen).
    ''' </summary>
    Public Function Importar_Arquivo_Transferencia() As Task(Of Dictionary(Of Movimento_Item, Exception))
        Dim Dialogo As New Microsoft.Win32.OpenFileDialog With {.Filter = "Arquivo Transferência (*.ts9) | *.ts9"}
        If Dialogo.ShowDialog() <> True Then Return Task.FromResult(Of Dictionary(Of Movimento_Item, Exception))(Nothing)
        Dim Arquivo = Arquivo_Transferencia.Ler(Dialogo.FileName)
        Dim Itens As New List(Of Movimento_Item)
        For Each Linha_Arquivo In Arquivo.Itens
            Dim Item = Controlador_Itens.Instanciar_Linha()
            With Item.Linha_Banco_Dados
                .Ordem_Prod_Serv = Linha_Arquivo.Ordem_Prod_Serv
                .Codigo = Linha_Arquivo.Codigo
                .Nome = Linha_Arquivo.Nome
                .Tipo = Linha_Arquivo.Tipo
                .Ordem_Cor = Linha_Arquivo.Ordem_Cor
                .Ordem_Tamanho = Linha_Arquivo.Ordem_Tamanho
                .Ordem_Edicao = Linha_Arquivo.Ordem_Edicao
            End With
            Item.Controlador_Movimento_Item = Controlador_Itens
            Item.Preco_Unitario = Linha_Arquivo.Preco_Unitario
            Item.Quantidade = Linha_Arquivo.Quantidade
            Itens.Add(Item)
        Next
        Return Task.FromResult(Importar_Itens(Itens, Nothing))
    End Function
#End Region

#Region "Importações"
    ''' <summary>The entry's items (deleted ones left out), as the tax check of the XML import goes through them.</summary>
    Public ReadOnly Property Movimento_Item_Entrada As List(Of Movimento_Item_Entrada)
        Get
            Return Controlador_Itens.Lista_Sem_Excluidos.OfType(Of Movimento_Item_Entrada)().ToList()
        End Get
    End Property

    ''' <summary>
    ''' Brings in the items (not deleted) of another movement as they are, their prices kept (the settings of this
    ''' screen are not applied); Validar checks each as one typed, Copiar_Cli_For gives an entry with no supplier the
    ''' other movement's person. The items of this same movement are already here: only the totals are worked out.
    ''' Returns the items refused with why.
    ''' </summary>
    Public Function Importar_Itens_Sem_Configuracao(Origem As Classe_Movimento, Validar As Boolean, Copiar_Cli_For As Boolean) As Dictionary(Of Movimento_Item, Exception)
        Dim Erros As New Dictionary(Of Movimento_Item, Exception)
        If Origem IsNot Me Then
            If Copiar_Cli_For AndAlso Linha.Ordem_Cli_For = 0 AndAlso Origem.Linha IsNot Nothing AndAlso Origem.Linha.Ordem_Cli_For <> 0 Then Inicia_Cli_For(Origem.Linha.Ordem_Cli_For)
            For Each Item In Origem.Controlador_Itens.Lista_Sem_Excluidos.ToList()
                Dim Novo = Copia_Item(Item)
                Try
                    If Validar Then Controlador_Itens.Validar_Item(Novo)
                    Controlador_Itens.Lista_Adiciona_Linha(Novo)
                Catch ex As Exception
                    Erros.Add(Item, ex)
                End Try
            Next
            Movimento_Alterado = True
        End If
        Calcula_Campos_Totalizadores(Nothing)
        Return Erros
    End Function

    ''' <summary>
    ''' Undoes the purchase order read (Linha) whose goods came in by an entry: its items read, it stops counting
    ''' in the stock and is written marked undone (Desefetivado_Estoque), as the partial receipt marks the order it receives.
    ''' </summary>
    Public Sub Desfazer_Pedido_Compra()
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Incorreto("Pedido", "O pedido de compra não foi encontrado.")
        Controlador_Itens.Pesquisar()
        If Linha.Efetivado_Estoque.GetValueOrDefault() Then Linha.Desefetivado_Estoque = True : Efetiva_Estoque(True, False).Wait()
    End Sub

    ''' <summary>
    ''' Makes the confirmed purchase order read (Linha) a purchase of the operation given: the operation and its kind are the
    ''' order's (Troca_Operacao) and the order is written so, its search row (Preencher_Pesquisa) too. As the partial receipt's
    ''' entry keeps the stock of the items it receives, the items keep counting in the stock when the operation moves stock and
    ''' stop counting when it does not; payables already made stay when the operation moves money and are undone when it does not
    ''' (Classe_Movimento_Tela_Saida.Desfazer_Financeiro).
    ''' </summary>
    Public Sub Transforma_Pedido_Compra(Operacao As Operacoes)
        Troca_Operacao(Operacao)
        Dim Nova = Controlador_Operacoes.Linha
        If Nova.Movimenta_Estoque = 0 Then Marcar_Estoque_Efetivado(Linha, Controlador_Itens.Lista_Produtos_Sem_Excluidos, False)
        If Not Nova.Movimenta_Dinheiro AndAlso Linha.Efetivado_Financeiro Then
            Classe_Movimento_Tela_Saida.Desfazer_Financeiro(Contexto_Linha, Linha.Ordem)
            Linha.Ordem_Financeiro = 0
            Linha.Efetivado_Financeiro = False
        End If
        Gravar()
    End Sub

    ''' <summary>
    ''' Brings in the items of a text file: one item a line, "code;quantity" or "code;quantity;unit price" (a tab may
    ''' stand for the semicolon). The lines refused are told together at the end (their number and why); the others stay.
    ''' </summary>
    Public Sub Importar_Arquivo_Texto(Arquivo As String)
        Dim Erros As New List(Of String)
        Dim Numero = 0
        For Each Texto In IO.File.ReadAllLines(Arquivo)
            Numero += 1
            If String.IsNullOrWhiteSpace(Texto) Then Continue For
            Try
                Dim Linha_Arquivo = Ler_Linha_Texto(Texto)
                Dim Produto = Funcoes_Util_Dados.Encontra_Produto(Linha_Arquivo.Item1)
                If Not Produto.Existe Then Throw New Campo_Incorreto("Produto", "Produto '" & Linha_Arquivo.Item1 & "' não encontrado.")
                Dim Item = Controlador_Itens.Instanciar_Linha()
                With Item.Linha_Banco_Dados
                    .Ordem_Prod_Serv = Produto.Ordem
                    .Codigo = Produto.Codigo
                    .Nome = Produto.Nome
                    .Tipo = Produto.Tipo
                    .Ordem_Cor = Produto.Ordem_Cor
                    .Ordem_Tamanho = Produto.Ordem_Tamanho
                    .Ordem_Edicao = Produto.Ordem_Edicao
                End With
                Item.Controlador_Movimento_Item = Controlador_Itens
                If Linha_Arquivo.Item3.HasValue Then Item.Preco_Unitario = Linha_Arquivo.Item3.Value
                Item.Quantidade = Linha_Arquivo.Item2
                Controlador_Itens.Validar_Item(Item)
                Controlador_Itens.Lista_Adiciona_Linha(Item)
            Catch ex As Exception
                Erros.Add("Linha " & Numero & ": " & ex.Message)
            End Try
        Next
        Movimento_Alterado = True
        Calcula_Campos_Totalizadores(Nothing)
        If Erros.Count > 0 Then Throw New Campo_Incorreto("Arquivo", String.Join(Environment.NewLine, Erros))
    End Sub

    ''' <summary>The code, quantity and unit price (when given) of a line of the text file; a bad number is refused.</summary>
    Public Shared Function Ler_Linha_Texto(Texto As String) As Tuple(Of String, Decimal, Decimal?)
        Dim Campos = Texto.Split({";"c, ControlChars.Tab}).Select(Function(C) C.Trim()).ToArray()
        Dim Cultura = Globalization.CultureInfo.GetCultureInfo("pt-BR")
        Dim Quantidade As Decimal, Preco As Decimal
        If Campos.Length < 2 OrElse Campos(0) = "" OrElse Not Decimal.TryParse(Campos(1), Globalization.NumberStyles.Number, Cultura, Quantidade) Then
            Throw New Campo_Incorreto("Quantidade", "A linha deve trazer o código e a quantidade do produto.")
        End If
        If Campos.Length < 3 OrElse Campos(2) = "" Then Return Tuple.Create(Campos(0), Quantidade, CType(Nothing, Decimal?))
        If Not Decimal.TryParse(Campos(2), Globalization.NumberStyles.Number, Cultura, Preco) Then Throw New Campo_Incorreto("Preço Unitário", "O preço unitário '" & Campos(2) & "' não é um número.")
        Return Tuple.Create(Campos(0), Quantidade, CType(Preco, Decimal?))
    End Function
#End Region

End Class
