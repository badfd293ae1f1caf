Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The service order of the maintenance screen (a registered order being followed up, closed,
''' reopened or delivered).
''' </summary>
Public Class Classe_Saida_Tela_Ordem_Servico_Manutencao
    Inherits Classe_Saida_Tela_Ordem_Servico

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>The settings of the screen.</summary>
    Public Shadows ReadOnly Property Controlador_Configuracao As Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao
        Get
            Return DirectCast(Configuracoes_Movimento, Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao)
        End Get
    End Property

    Protected Overrides Function Criar_Configuracoes() As Classe_Configuracoes_Tela_Saida
        Return New Classe_Saida_Tela_Ordem_Servico_Configuracoes_Manutencao
    End Function

    ''' <summary>The order's data as read (its changes, such as the credit entry tied to it, Ordem_Credito_Cli_For, are told through it).</summary>
    Public ReadOnly Property Controlador_Movimento_Ordem_Servico_Credito As Movimento_Ordem_Servico
        Get
            Return Controlador_Movimento_Ordem_Servico.Linha
        End Get
    End Property

    ''' <summary>The delivery of the order needs its date, who it was delivered to and the employee who delivered it.</summary>
    Public Sub Validar_Dados_Entrega()
        Dim OS = Controlador_Movimento_Ordem_Servico
        Validar_Entrega(OS.Linha.Entregue_Data, OS.Linha.Entregue_Para, OS.Detalhe_Funcionario_Entrega.Valor_Salvar)
    End Sub

    ''' <summary>The rule of a delivery: its date, who received it and the employee (key) who delivered it are required.</summary>
    Public Shared Sub Validar_Entrega(Data_Entrega As Date?, Entregue_Para As String, Funcionario As Object)
        If Data_Entrega Is Nothing Then Throw New Campo_Obrigatorio_Branco("Data Entrega")
        If String.IsNullOrWhiteSpace(Entregue_Para) Then Throw New Campo_Obrigatorio_Branco("Entregue Para")
        If Funcionario Is Nothing OrElse Not IsNumeric(Funcionario) OrElse CInt(Funcionario) = 0 Then Throw New Campo_Obrigatorio_Branco("Entregue Por")
    End Sub

    ''' <summary>The budget of the order takes the order's total (its products and services with their discounts).</summary>
    Public Sub Transferir_Valor_Para_Orcamento()
        Controlador_Movimento_Ordem_Servico.Linha.Valor_Orcamento = Controlador_Itens.Lista_Sem_Excluidos.Sum(Function(I) I.Preco_Total_Com_Desconto)
        Movimento_Alterado = True
    End Sub

    ''' <summary>What the sale made from the order holds: its number and the items that could not go into it, each with its error.</summary>
    Public Class Retorno_Gerar_Saida_Atraves_Ordem_Servico
        Public Property Sequencia_Saida As Integer
        Public Property Ordem_Saida As Integer
        Public Property Itens_Nao_Adicionados As Dictionary(Of Movimento_Item, Exception)
    End Class

    ''' <summary>
    ''' Makes a sale of the order: the order's customer, the exit operation of the screen's settings (when set), the
    ''' order's products and services; it is written and the order is kept as imported into it. The items that could
    ''' not go into it are returned; with none going in, no sale is written.
    ''' </summary>
    Public Function Gerar_Saida_Atraves_Ordem_Servico() As Retorno_Gerar_Saida_Atraves_Ordem_Servico
        If Linha Is Nothing OrElse Linha.Ordem = 0 Then Throw New Campo_Incorreto("OS", "Encontre ou grave uma O.S. antes.")
        Dim Saida As New Classe_Movimento_Saida_Tela_Saida
        Saida.Nova_Linha()
        If Linha.Ordem_Cli_For <> 0 Then Saida.Inicia_Cli_For(Linha.Ordem_Cli_For)
        Dim Ordem_Operacao = Controlador_Configuracao.Detalhe_Operacao_Saida.Valor_Salvar
        If Ordem_Operacao IsNot Nothing AndAlso IsNumeric(Ordem_Operacao) AndAlso CInt(Ordem_Operacao) <> 0 Then
            Dim Ordem = CInt(Ordem_Operacao)
            Dim Operacao As Operacoes
            Using Contexto = S9DbContext.Conectar(S9_Ambiente.Ambiente.Banco_Dados.Conexao_Shop9, S9_Ambiente.Ambiente.Banco_Dados.Caminho_ArqID)
                Operacao = Contexto.Set(Of Operacoes)().AsNoTracking().FirstOrDefault(Function(O) O.Ordem = Ordem)
            End Using
            If Operacao IsNot Nothing Then Saida.Troca_Operacao(Operacao)
        End If

        Dim Retorno As New Retorno_Gerar_Saida_Atraves_Ordem_Servico
        Retorno.Itens_Nao_Adicionados = Saida.Importar_Itens_Ordem_Servico(Me)
        If Saida.Controlador_Itens.Lista_Sem_Excluidos.Count = 0 Then Return Retorno

        Dim Erro As Exception = Nothing
        Dim Concluiu As Gravacao_ConcluidaEventHandler = Sub(ex) Erro = ex
        AddHandler Saida.Gravacao_Concluida, Concluiu
        Try
            Saida.Gravar_Linha()
        Finally
            RemoveHandler Saida.Gravacao_Concluida, Concluiu
        End Try
        If Erro IsNot Nothing Then Throw Erro
        Retorno.Sequencia_Saida = Saida.Linha.Sequencia
        Retorno.Ordem_Saida = Saida.Linha.Ordem
        Return Retorno
    End Function

End Class
