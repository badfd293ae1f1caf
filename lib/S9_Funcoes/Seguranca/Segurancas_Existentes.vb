Namespace Seguranca
    ''' <summary>
    ''' The items an employee's security list can hold: the screens whose rights the system checks
    ''' (Classe_Segurancas.Consultar_Seguranca is called with these names), by group.
    ''' </summary>
    Public Class Segurancas_Existentes

        Private Shared ReadOnly _Instancia As New Segurancas_Existentes

        Public Shared ReadOnly Property Instancia As Segurancas_Existentes
            Get
                Return _Instancia
            End Get
        End Property

        Public ReadOnly Property Lista As New List(Of Item_Seguranca) From {
            New Item_Seguranca With {.Codigo = 1, .Grupo = "Cadastros", .Tela = "Cli_For", .Descricao = "Cli For"},
            New Item_Seguranca With {.Codigo = 2, .Grupo = "Cadastros", .Tela = "Prod_Serv", .Descricao = "Prod Serv"},
            New Item_Seguranca With {.Codigo = 3, .Grupo = "Cadastros", .Tela = "Funcionarios", .Descricao = "Funcionarios"},
            New Item_Seguranca With {.Codigo = 4, .Grupo = "Cadastros", .Tela = "Cidades", .Descricao = "Cidades"},
            New Item_Seguranca With {.Codigo = 5, .Grupo = "Cadastros", .Tela = "Caixas", .Descricao = "Caixas"},
            New Item_Seguranca With {.Codigo = 6, .Grupo = "Cadastros", .Tela = "Cartoes", .Descricao = "Cartoes"},
            New Item_Seguranca With {.Codigo = 7, .Grupo = "Cadastros", .Tela = "Centro_Custo", .Descricao = "Centro Custo"},
            New Item_Seguranca With {.Codigo = 8, .Grupo = "Cadastros", .Tela = "Contas_Bancarias", .Descricao = "Contas Bancarias"},
            New Item_Seguranca With {.Codigo = 9, .Grupo = "Cadastros", .Tela = "Transportadoras", .Descricao = "Transportadoras"},
            New Item_Seguranca With {.Codigo = 10, .Grupo = "Cadastros", .Tela = "Fretes", .Descricao = "Fretes"},
            New Item_Seguranca With {.Codigo = 11, .Grupo = "Cadastros", .Tela = "Transporte", .Descricao = "Transporte"},
            New Item_Seguranca With {.Codigo = 12, .Grupo = "Cadastros", .Tela = "Cadastro_Tabelas_Precos", .Descricao = "Cadastro Tabelas Precos"},
            New Item_Seguranca With {.Codigo = 13, .Grupo = "Cadastros", .Tela = "Configurar_Tabelas_Precos", .Descricao = "Configurar Tabelas Precos"},
            New Item_Seguranca With {.Codigo = 14, .Grupo = "Cadastros", .Tela = "Mensagens_Cidade_Estado", .Descricao = "Mensagens Cidade Estado"},
            New Item_Seguranca With {.Codigo = 15, .Grupo = "Cadastros", .Tela = "Operacoes_Entrada", .Descricao = "Operacoes Entrada"},
            New Item_Seguranca With {.Codigo = 16, .Grupo = "Cadastros", .Tela = "Operacoes_Saida", .Descricao = "Operacoes Saida"},
            New Item_Seguranca With {.Codigo = 17, .Grupo = "Cadastros", .Tela = "Classes_Impostos_Entrada", .Descricao = "Classes Impostos Entrada"},
            New Item_Seguranca With {.Codigo = 18, .Grupo = "Cadastros", .Tela = "Classes_Impostos_Saida", .Descricao = "Classes Impostos Saida"},
            New Item_Seguranca With {.Codigo = 19, .Grupo = "Cadastros", .Tela = "Plano_Contas1", .Descricao = "Plano Contas1"},
            New Item_Seguranca With {.Codigo = 20, .Grupo = "Cadastros", .Tela = "Plano_Contas2", .Descricao = "Plano Contas2"},
            New Item_Seguranca With {.Codigo = 21, .Grupo = "Cadastros", .Tela = "Plano_Contas3", .Descricao = "Plano Contas3"},
            New Item_Seguranca With {.Codigo = 22, .Grupo = "Cadastros", .Tela = "Meta_Vendas_Cadastro", .Descricao = "Meta Vendas Cadastro"},
            New Item_Seguranca With {.Codigo = 23, .Grupo = "Cadastros", .Tela = "Alterar_Dados", .Descricao = "Alterar Dados"},
            New Item_Seguranca With {.Codigo = 24, .Grupo = "Escritório", .Tela = "Agenda", .Descricao = "Agenda"},
            New Item_Seguranca With {.Codigo = 25, .Grupo = "Escritório", .Tela = "Compromissos", .Descricao = "Compromissos"},
            New Item_Seguranca With {.Codigo = 26, .Grupo = "Escritório", .Tela = "A_Fazer", .Descricao = "A Fazer"},
            New Item_Seguranca With {.Codigo = 27, .Grupo = "Escritório", .Tela = "Anotacoes", .Descricao = "Anotacoes"},
            New Item_Seguranca With {.Codigo = 28, .Grupo = "Escritório", .Tela = "Cadastro_Documentos", .Descricao = "Cadastro Documentos"},
            New Item_Seguranca With {.Codigo = 29, .Grupo = "Escritório", .Tela = "Cotacoes", .Descricao = "Cotacoes"},
            New Item_Seguranca With {.Codigo = 30, .Grupo = "Escritório", .Tela = "Envio_Email_Impressao_Cartas", .Descricao = "Envio Email Impressao Cartas"},
            New Item_Seguranca With {.Codigo = 31, .Grupo = "Escritório", .Tela = "Dados_Envio", .Descricao = "Dados Envio"},
            New Item_Seguranca With {.Codigo = 32, .Grupo = "Movimento", .Tela = "Saidas", .Descricao = "Saidas"},
            New Item_Seguranca With {.Codigo = 33, .Grupo = "Movimento", .Tela = "Saidas_1", .Descricao = "Saidas 1"},
            New Item_Seguranca With {.Codigo = 34, .Grupo = "Movimento", .Tela = "Saidas_2", .Descricao = "Saidas 2"},
            New Item_Seguranca With {.Codigo = 35, .Grupo = "Movimento", .Tela = "Saidas_3", .Descricao = "Saidas 3"},
            New Item_Seguranca With {.Codigo = 36, .Grupo = "Movimento", .Tela = "Entradas", .Descricao = "Entradas"},
            New Item_Seguranca With {.Codigo = 37, .Grupo = "Movimento", .Tela = "Saidas_ECF", .Descricao = "Saidas ECF"},
            New Item_Seguranca With {.Codigo = 38, .Grupo = "Movimento", .Tela = "Saidas_PV", .Descricao = "Saidas PV"},
            New Item_Seguranca With {.Codigo = 39, .Grupo = "Movimento", .Tela = "Saidas_NFCe", .Descricao = "Saidas NFCe"},
            New Item_Seguranca With {.Codigo = 40, .Grupo = "Movimento", .Tela = "Encomendas", .Descricao = "Encomendas"},
            New Item_Seguranca With {.Codigo = 41, .Grupo = "Movimento", .Tela = "Cotacao_Compra", .Descricao = "Cotacao Compra"},
            New Item_Seguranca With {.Codigo = 42, .Grupo = "Movimento", .Tela = "Transferencia_Filiais", .Descricao = "Transferencia Filiais"},
            New Item_Seguranca With {.Codigo = 43, .Grupo = "Movimento", .Tela = "Contagem_Estoque", .Descricao = "Contagem Estoque"},
            New Item_Seguranca With {.Codigo = 44, .Grupo = "Movimento", .Tela = "Fracionamento_Produtos", .Descricao = "Fracionamento Produtos"},
            New Item_Seguranca With {.Codigo = 45, .Grupo = "Movimento", .Tela = "Manutencao_OS", .Descricao = "Manutencao OS"},
            New Item_Seguranca With {.Codigo = 46, .Grupo = "Movimento", .Tela = "Lancamento_Pontos_Cliente", .Descricao = "Lancamento Pontos Cliente"},
            New Item_Seguranca With {.Codigo = 47, .Grupo = "Financeiro", .Tela = "Lancamento_Contas_Pagar", .Descricao = "Lancamento Contas Pagar"},
            New Item_Seguranca With {.Codigo = 48, .Grupo = "Financeiro", .Tela = "Lancamento_Contas_Receber", .Descricao = "Lancamento Contas Receber"},
            New Item_Seguranca With {.Codigo = 49, .Grupo = "Financeiro", .Tela = "Lancamento_Conta_Caderno", .Descricao = "Lancamento Conta Caderno"},
            New Item_Seguranca With {.Codigo = 50, .Grupo = "Financeiro", .Tela = "Lancamento_Baixa_Vales_Funcionarios", .Descricao = "Lancamento Baixa Vales Funcionarios"},
            New Item_Seguranca With {.Codigo = 51, .Grupo = "Financeiro", .Tela = "Movimentacao_Caixa", .Descricao = "Movimentacao Caixa"},
            New Item_Seguranca With {.Codigo = 52, .Grupo = "Financeiro", .Tela = "Contas_Consumo", .Descricao = "Contas Consumo"},
            New Item_Seguranca With {.Codigo = 53, .Grupo = "Financeiro", .Tela = "Config_Passos_Cobranca", .Descricao = "Config Passos Cobranca"},
            New Item_Seguranca With {.Codigo = 54, .Grupo = "Financeiro", .Tela = "Abrir_Fechar_Dias", .Descricao = "Abrir Fechar Dias"},
            New Item_Seguranca With {.Codigo = 55, .Grupo = "Preços", .Tela = "Lancamento_Precos", .Descricao = "Lancamento Precos"},
            New Item_Seguranca With {.Codigo = 56, .Grupo = "Preços", .Tela = "Lancar_Promocoes", .Descricao = "Lancar Promocoes"},
            New Item_Seguranca With {.Codigo = 57, .Grupo = "Preços", .Tela = "Remarcacao_Precos", .Descricao = "Remarcacao Precos"},
            New Item_Seguranca With {.Codigo = 58, .Grupo = "Preços", .Tela = "Imprimir_Precos", .Descricao = "Imprimir Precos"},
            New Item_Seguranca With {.Codigo = 59, .Grupo = "Preços", .Tela = "Calcula_Preco_Venda_Completo", .Descricao = "Calcula Preco Venda Completo"},
            New Item_Seguranca With {.Codigo = 60, .Grupo = "Preços", .Tela = "Calcula_Preco_Venda_Simplificado", .Descricao = "Calcula Preco Venda Simplificado"},
            New Item_Seguranca With {.Codigo = 61, .Grupo = "Configurações", .Tela = "Parametros_Filial", .Descricao = "Parametros Filial"},
            New Item_Seguranca With {.Codigo = 62, .Grupo = "Configurações", .Tela = "Parametros_Impressora", .Descricao = "Parametros Impressora"},
            New Item_Seguranca With {.Codigo = 63, .Grupo = "Configurações", .Tela = "Configuracoes_Gerais", .Descricao = "Configuracoes Gerais"},
            New Item_Seguranca With {.Codigo = 64, .Grupo = "Configurações", .Tela = "Configuracoes_Gerais_OS", .Descricao = "Configuracoes Gerais OS"},
            New Item_Seguranca With {.Codigo = 65, .Grupo = "Configurações", .Tela = "Configuracoes_Balanca", .Descricao = "Configuracoes Balanca"},
            New Item_Seguranca With {.Codigo = 66, .Grupo = "Configurações", .Tela = "Configuracoes_Layout_Email", .Descricao = "Configuracoes Layout Email"},
            New Item_Seguranca With {.Codigo = 67, .Grupo = "Configurações", .Tela = "Configuracoes_Servidor_Email", .Descricao = "Configuracoes Servidor Email"},
            New Item_Seguranca With {.Codigo = 68, .Grupo = "Configurações", .Tela = "Layout_Configuravel", .Descricao = "Layout Configuravel"},
            New Item_Seguranca With {.Codigo = 69, .Grupo = "Configurações", .Tela = "DAVOS_Configuracao", .Descricao = "DAVOS Configuracao"}
        }

        ''' <summary>The item of a screen name ("Cli_For"); Nothing when the name is not in the list.</summary>
        Public Function Localizar(Tela As String) As Item_Seguranca
            Return Lista.FirstOrDefault(Function(I) String.Equals(I.Tela, Tela, StringComparison.OrdinalIgnoreCase))
        End Function

    End Class
End Namespace
