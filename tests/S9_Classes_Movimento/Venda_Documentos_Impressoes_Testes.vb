Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Classe_Dados
Imports S9_Classes
Imports Xunit

Public Class Venda_Documentos_Impressoes_Testes

    <Fact>
    Public Sub NFCe_Da_Venda_Sai_No_Modelo_Que_O_Danfe_Procura()
        Dim Nota As New Classe_Movimento_NFe(Nothing, Identificacao_Documento.NFCe)
        Assert.Equal("65", Nota.Modelo)
        Assert.Equal(Nota.Modelo, Classe_Movimento_Documentos_Fiscais.Modelo_De(Identificacao_Documento.NFCe))
    End Sub

    <Fact>
    Public Sub Carne_Imprime_As_Contas_De_Carne_Do_Acerto_Da_Venda_Por_Vencimento()
        Dim Contas = {Conta(1, 5, Tipos_Conta.Cheque, #3/1/2026#), Conta(2, 5, Tipos_Conta.Carne, #4/1/2026#),
                      Conta(3, 5, Tipos_Conta.Carnê, #3/15/2026#), Conta(4, 9, Tipos_Conta.Carne, #2/1/2026#)}.AsQueryable()

        Dim Impressas = Modulo_Relatorios.Contas_Dos_Acertos(Contas, {5}.AsQueryable(), Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne())
        Assert.Equal({3, 2}, Impressas.Select(Function(C) C.Ordem).ToArray())
    End Sub

    <Fact>
    Public Sub Ticket_Sem_O_Movimento_Nao_Tem_O_Que_Imprimir()
        Dim Erro = Assert.Throws(Of S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia)(Sub() Modulo_Relatorios.Texto_Movimento(7, 0))
        Assert.Equal("Não há movimento para imprimir.", Erro.Message)
    End Sub

    <Fact>
    Public Sub Cupom_Abre_No_Primeiro_Item_E_Fecha_Pago_Com_As_Formas_Do_Acerto()
        Dim Impressora As New Impressora_Gravando With {.Resposta_Fechamento = True}
        Impressora_Fiscal.Instancia = Impressora
        Try
            Dim Venda As New Classe_Movimento_Saida_Tela_Saida_Fiscal With {.Linha = New Movimento With {.Entrada_Saida = "S", .Desconto_Valor_Somado = 1D}}
            Dim Item As New Movimento_Item_Saida With {.Quantidade = 2D, .Preco_Unitario = 5D}
            Item.Linha_Banco_Dados.Codigo = "A1"
            Venda.Registra_Item_Cupom_Fiscal(Item)
            Venda.Registra_Item_Cupom_Fiscal(Item)
            Venda.Controlador_Itens.Lista_Adiciona_Linha(Item)
            Venda.Controlador_Formas_Recebimento_Pagamento.Linha.Dinheiro_Valor = 19D

            Assert.True(Venda.Fecha_Cupom_Fiscal("Volte sempre"))
            Assert.True(Venda.Cupom_Fechado)
            Assert.Equal({"Abre", "Item A1 2 5", "Item A1 2 5", "Totaliza 1", "Paga Dinheiro 19", "Fecha Volte sempre"}, Impressora.Comandos)

            Impressora.Resposta_Fechamento = False
            Dim Recusada As New Classe_Movimento_Saida_Tela_Saida_Fiscal With {.Linha = New Movimento With {.Entrada_Saida = "S"}}
            Recusada.Registra_Item_Cupom_Fiscal(Item)
            Recusada.Controlador_Itens.Lista_Adiciona_Linha(Item)
            Assert.False(Recusada.Fecha_Cupom_Fiscal(""))
            Assert.False(Recusada.Cupom_Fechado)
        Finally
            Impressora_Fiscal.Instancia = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' P1 (exit class for operation 001 in SP: CFOP 5102, ICMS 00 at 18 %) sold on the coupon screen reaches the printer
    ''' with the CST and rate the sale keeps.
    ''' </summary>
    <Fact>
    Public Sub Item_Do_Cupom_Vai_A_Impressora_Com_Os_Impostos_Da_Venda()
        Dim Impressora As New Impressora_Gravando
        Na_Tela_De_Cupom(Impressora,
            Sub(Venda, Linhas)
                NFe_Testes.Digitar(Venda, 0, Linhas)
                Assert.Equal(11, Venda.Controlador_Itens.Lista.Single().Linha_Banco_Dados.Ordem_CFOP_Prod_NF)
            End Sub)
        Assert.Equal({"Abre", "Item P1 1 0 00 18"}, Impressora.Comandos)
    End Sub

    ''' <summary>
    ''' Two coupon sales in a row on one coupon screen's controller: each, saved once its coupon is closed (Fechar_Cupom_Fiscal),
    ''' then followed by a new sale, opens its own coupon with its first item and closes it in the printer, and is written with
    ''' its coupon's row (model 2D, the printer's COO 7); the new sale's coupon has no number yet.
    ''' </summary>
    <Fact>
    Public Sub Cada_Venda_Da_Tela_De_Cupom_Abre_E_Fecha_O_Seu_Cupom()
        Dim Impressora As New Impressora_Gravando With {.Resposta_Fechamento = True}
        Dim Servidor = Na_Tela_De_Cupom(Impressora,
            Sub(Venda, Linhas)
                For Each Vez In {1, 2}
                    NFe_Testes.Digitar(Venda, 0, Linhas)
                    Assert.True(S9_Telas.Modulo_Movimento_Saida.Fechar_Cupom_Fiscal(Nothing, Venda))
                    Venda.Gravar()
                    Venda.Nova_Linha()
                Next
                Assert.Null(Venda.Linha_Cupom.Numero)
            End Sub)
        Dim Cupom = {"Abre", "Item P1 1 0 00 18", "Totaliza 0", "Fecha "}
        Assert.Equal(Cupom.Concat(Cupom), Impressora.Comandos)
        Assert.Equal({"7", "7"}, Servidor.Valores.Where(Function(V) V.ContainsKey("Modelo") AndAlso "2D".Equals(V("Modelo"))).Select(Function(V) V("Numero")))
    End Sub

    ''' <summary>
    ''' The program's fiscal printer on the coupon screen's controller: two sales of P1 paid with 10,00 in cash are closed with
    ''' consecutive COOs, written on their coupon rows, the second is cancelled and its row marked so, and the X reading and
    ''' the MFD mirror of today hold them; the printer met again (the program started again) goes on from its last COO.
    ''' </summary>
    <Fact>
    Public Sub Impressora_Fiscal_Numera_Cancela_E_Guarda_Os_Cupons()
        NFe_Testes.Na_Pasta_Do_Programa(
            Sub(Pasta)
                Dim Espelho = IO.Path.Combine(Pasta, "MFD.txt")
                Dim Servidor = Na_Tela_De_Cupom(New Impressora_Fiscal,
                    Sub(Venda, Linhas)
                        For Each Vez In {1, 2}
                            If Vez = 2 Then Venda.Nova_Linha()
                            NFe_Testes.Digitar(Venda, 0, Linhas, Preco_Unitario:=10D)
                            Venda.Controlador_Formas_Recebimento_Pagamento.Linha.Dinheiro_Valor = 10D
                            Assert.True(S9_Telas.Modulo_Movimento_Saida.Fechar_Cupom_Fiscal(Nothing, Venda))
                            Venda.Gravar()
                        Next
                        Assert.True(Venda.Cancela_Cupom_Fiscal())
                        Classe_Fiscal_Menu_Fiscal.Leitura_X()
                        Call New Classe_Fiscal_Espelho_MFD With {.Data_Inicial = Date.Today, .Data_Final = Date.Today, .Caminho_Arquivo = Espelho}.Gerar()
                    End Sub)
                Assert.Equal({"1", "2"}, Servidor.Valores.Where(Function(V) V.ContainsKey("Modelo") AndAlso "2D".Equals(V("Modelo"))).Select(Function(V) V("Numero")))
                Assert.Contains(True, Servidor.Atualizada("Movimento_Documentos_Fiscais").Values)
                Dim Texto = IO.File.ReadAllText(Espelho)
                Assert.True({"COO 000001", "COO 000002", "CUPOM FISCAL CANCELADO", "COO 000003", "LEITURA X"}.All(Function(T) Texto.Contains(T)), Texto)
                Assert.Equal(3, New Impressora_Fiscal().COO)
            End Sub)
    End Sub

    ''' <summary>A written sale whose coupon (model 2D) was cancelled has no coupon to stop its NF-e; one whose coupon stands has.</summary>
    <Fact>
    Public Sub Cupom_Cancelado_Nao_Impede_A_NFe_Da_Venda()
        For Each Cancelado In {True, False}
            Dim Tem_Cupom As Boolean
            Dim Cupom As New Movimento_Documentos_Fiscais With {.Ordem = 1, .Ordem_Movimento = 9, .Modelo = Classe_Movimento_Documentos_Fiscais.Modelo_Cupom_Fiscal, .Documento_Cancelado = Cancelado}
            Consultas_Traduzidas_Testes.Servidor(Sub() Tem_Cupom = New Classe_Movimento_Saida_Tela_Saida With {.Linha = New Movimento With {.Ordem = 9}}.Linha_Tem_Cupom,
                                                 New Dictionary(Of String, IEnumerable) From {{"Movimento_Documentos_Fiscais", {Cupom}}})
            Assert.Equal(Not Cancelado, Tem_Cupom)
        Next
    End Sub

    ''' <summary>
    ''' Runs a sale of operation 001 on the coupon screen's controller (the branch in SP, the printer given installed and the
    ''' fiscal parameters set) with the rows the server holds for a sale (NFe_Testes.Cadastros_Venda); gives the server.
    ''' </summary>
    Private Shared Function Na_Tela_De_Cupom(Impressora As IImpressorasFiscais, Acao As Action(Of Classe_Movimento_Saida_Tela_Saida_Fiscal, Dictionary(Of String, IEnumerable))) As Sem_Servidor
        Dim Geral = S9_Ambiente.Ambiente.Fiscal.Geral.Instancia
        Impressora_Fiscal.Instancia = Impressora
        S9_Ambiente.Ambiente.Fiscal.Geral.Instancia = New S9_Ambiente.Ambiente.Fiscal.Geral With {.Ordem_Parametros_Fiscal = 1}
        Dim Linhas = NFe_Testes.Cadastros_Venda()
        Try
            Return Consultas_Traduzidas_Testes.Servidor(
                Sub()
                    S9_Ambiente.Ambiente.Filial_Atual.Instancia = New Filiais With {.Ordem = 3, .UF = "SP"}
                    Dim Venda As New Classe_Movimento_Saida_Tela_Saida_Fiscal
                    Venda.Nova_Linha()
                    Venda.Controlador_Operacoes.Acha1_Movimento_Ordem(1)
                    Acao(Venda, Linhas)
                End Sub, Linhas)
        Finally
            Impressora_Fiscal.Instancia = Nothing
            S9_Ambiente.Ambiente.Fiscal.Geral.Instancia = Geral
        End Try
    End Function

    ''' <summary>A fiscal printer that writes down the coupon's commands and closes it as told.</summary>
    Private Class Impressora_Gravando
        Implements IImpressorasFiscais

        Public Comandos As New List(Of String)
        Public Resposta_Fechamento As Boolean
        Private _Aberto As Boolean

        Public Property Estado_Impressora As S9_Ambiente.Enumerador.Fiscal_Estado_ECF Implements IImpressorasFiscais.Estado_Impressora
        Public ReadOnly Property Estado_Impressora_Valor As String = "" Implements IImpressorasFiscais.Estado_Impressora_Valor
        Public ReadOnly Property Cupom_Aberto As Boolean Implements IImpressorasFiscais.Cupom_Aberto
            Get
                Return _Aberto
            End Get
        End Property
        Public ReadOnly Property COO As Integer = 7 Implements IImpressorasFiscais.COO
        Public ReadOnly Property Data_Software_Basico As Date? Implements IImpressorasFiscais.Data_Software_Basico
        Public ReadOnly Property MFD_Adicional As String = "" Implements IImpressorasFiscais.MFD_Adicional
        Public ReadOnly Property Data_Hora As Date = #3/5/2026# Implements IImpressorasFiscais.Data_Hora

        Public Sub Abre_Cupom(CPF_CNPJ As String, Nome As String, Endereco As String) Implements IImpressorasFiscais.Abre_Cupom
            _Aberto = True
            Comandos.Add("Abre")
        End Sub
        Public Sub Vende_Item(Codigo As String, Descricao As String, Situacao_Tributaria As String, Aliquota As Decimal, Quantidade As Decimal, Valor_Unitario As Decimal, Desconto As Decimal) Implements IImpressorasFiscais.Vende_Item
            Comandos.Add("Item " & Codigo & " " & Quantidade & " " & Valor_Unitario & If(Situacao_Tributaria Is Nothing, "", " " & Situacao_Tributaria & " " & Aliquota))
        End Sub
        Public Sub Totaliza_Cupom(Desconto As Decimal) Implements IImpressorasFiscais.Totaliza_Cupom
            Comandos.Add("Totaliza " & Desconto)
        End Sub
        Public Sub Efetua_Forma_Pagamento(Forma As String, Valor As Decimal) Implements IImpressorasFiscais.Efetua_Forma_Pagamento
            Comandos.Add("Paga " & Forma & " " & Valor)
        End Sub
        Public Function Fecha_Cupom(Mensagem As String) As Boolean Implements IImpressorasFiscais.Fecha_Cupom
            Comandos.Add("Fecha " & Mensagem)
            _Aberto = Not Resposta_Fechamento
            Return Resposta_Fechamento
        End Function

        Public Function Verifica_Comunicacao(Optional Exibir_Mensagem As Boolean = True) As Boolean Implements IImpressorasFiscais.Verifica_Comunicacao
            Return True
        End Function
        Public Sub Abre_Gaveta() Implements IImpressorasFiscais.Abre_Gaveta
        End Sub
        Public Sub Cancela_Cupom() Implements IImpressorasFiscais.Cancela_Cupom
        End Sub
        Public Sub Leitura_Memoria_Fiscal(Tipo As S9_Ambiente.Enumerador.Fiscal_Tipo_Imprime_MF, Data_Inicial As Date?, Data_Final As Date?, Reducao_Inicial As Integer, Reducao_Final As Integer) Implements IImpressorasFiscais.Leitura_Memoria_Fiscal
        End Sub
        Public Sub Gerar_Arquivo_Memoria(Arquivo As S9_Ambiente.Enumerador.Fiscal_Tipo_Leitura_MF, Por_Data As Boolean, Data_Inicial As Date?, Data_Final As Date?, Inicial As Integer, Final As Integer, Caminho As String) Implements IImpressorasFiscais.Gerar_Arquivo_Memoria
        End Sub
        Public Sub Gerar_Espelho_MFD(Data_Inicial As Date, Data_Final As Date, Caminho As String) Implements IImpressorasFiscais.Gerar_Espelho_MFD
        End Sub
        Public Function Dados_Configuracao() As Dados_Resposta_ECF Implements IImpressorasFiscais.Dados_Configuracao
            Return Nothing
        End Function
        Public Sub Leitura_X() Implements IImpressorasFiscais.Leitura_X
        End Sub
        Public Sub Imprime_Gerencial(Indice As Integer, Linhas As IEnumerable(Of String)) Implements IImpressorasFiscais.Imprime_Gerencial
        End Sub
    End Class

    Private Shared Function Conta(Ordem As Integer, Acerto As Integer, Tipo As Tipos_Conta, Vencimento As Date) As Financeiro_Contas
        Return New Financeiro_Contas With {.Ordem = Ordem, .Ordem_Formas_Recebimento_Pagamento = Acerto,
                                           .Tipo = Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipo), .Data_Vencimento = Vencimento}
    End Function

End Class
