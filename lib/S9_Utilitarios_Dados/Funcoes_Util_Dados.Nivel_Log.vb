Partial Public Module Funcoes_Util_Dados

    ''' <summary>
    ''' How detailed or important a log entry is.
    ''' </summary>
    Public Enum Nivel_Log
        _1 = 0
        _1_Baixo = 1
        Alteracao = 2
        Alterações = 3
        Alto = 4
        Atividade_Usuario = 5
        Aviso = 6
        BAIXA = 7
        Baixo = 8
        Basico = 9
        Botao = 10
        Chamada_De_Funcao = 11
        Descricao = 12
        Desktop_Lite = 13
        Detalhado = 14
        Detalhamento = 15
        Detalhe = 16
        Div = 17
        Essencial = 18
        Geral = 19
        Importante = 20
        Info = 21
        Informacao = 22
        Informacao_Superficial = 23
        Informativo = 24
        Intermediario = 25
        Leve = 26
        Media = 27
        Menos = 28
        Minimo = 29
        Movimentacao = 30
        Movimento = 31
        N_A = 32
        Nao_Definido_0 = 33
        NENHUM = 34
        Nenhum_Nivel = 35
        Nivel_Normal = 36
        Normal = 37
        Operacao = 38
        OPERACOES_COM_SUCESSO = 39
        Padrao = 40
        Simples = 41
        Sistema = 42
        StandBy = 43
        Trace = 44
        Usuario = 45
        Usuário = 46
    End Enum

End Module
