Partial Public Module Funcoes_Util_Dados

    ''' <summary>
    ''' The area of the system a log entry belongs to.
    ''' </summary>
    Public Enum Modulo_Log
        _01_Interface = 0
        Abrir_Fechar_Dia = 1
        Administrativo = 2
        Aviso = 3
        BACKOFFICE = 4
        Cadastro = 5
        Cadastros = 6
        Cadastros_Basicos = 7
        Cadastros_Fixos = 8
        Cadastros_Gerais = 9
        Classe_Transacao = 10
        Clientes = 11
        Comercial = 12
        Compras = 13
        Configuracao_Sistema = 14
        Configuracoes = 15
        Contas_Receber_Pagar = 16
        Correcao_Estoque = 17
        Desktop = 18
        Documentos = 19
        Eltavel_9 = 20
        Escritorio = 21
        Escritorios = 22
        Financeiro = 23
        Financeiro_Contas_Caderno = 24
        Formula_de_Vendas = 25
        Geral = 26
        Gerencial_Entrada_Estoque_Interno_Saida = 27
        GESTOR = 28
        Logistica = 29
        Mais_Telas_Dados = 30
        Modulo_Cadastro = 31
        MODULO_GERAL = 32
        Movimento = 33
        Movimentos = 34
        Módulo_Outros = 35
        Nenhum = 36
        Outros = 37
        Posseiro = 38
        Principal = 39
        Produto = 40
        Produtos_e_servicos = 41
        ProdutoServico = 42
        S9_Telas = 43
        Sair_Do_Sistema = 44
        Servicao = 45
        Shop9 = 46
        Shop_Controle = 47
        SISTEMA = 48
        Tela = 49
        TelaCli_For = 50
        Telas = 51
        Telas_Completas = 52
        TODOS_GERAL = 53
        Venda = 54
        Vendas = 55
    End Enum

End Module
