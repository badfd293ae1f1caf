Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The settings of the product fractioning of the branch (screen CONFIGURACOES_FRACIONAMENTO): the entry and exit
''' operations proposed for its movements, chosen through Detalhe_Operacao_Entrada / Detalhe_Operacao_Saida;
''' Seta_Configuracoes takes the choices into the settings, Salvar_Configuracoes writes them.
''' </summary>
Public Class Classe_Movimento_Prod_Serv_Fracionamento_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public ReadOnly Property Detalhe_Operacao_Entrada As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Operacao_Saida As New Detalhes_Sub_Tabela(Of Operacoes)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, 0, "CONFIGURACOES_FRACIONAMENTO", "", True)
        If OPERACAO_ENTRADA_PADRAO <> 0 Then Detalhe_Operacao_Entrada.Valor_Salvar = OPERACAO_ENTRADA_PADRAO
        If OPERACAO_SAIDA_PADRAO <> 0 Then Detalhe_Operacao_Saida.Valor_Salvar = OPERACAO_SAIDA_PADRAO
    End Sub

    Public Property OPERACAO_ENTRADA_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    Public Property OPERACAO_SAIDA_PADRAO As Integer
        Get
            Return Ler(0)
        End Get
        Set(value As Integer)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Takes the operations chosen into the settings.</summary>
    Public Sub Seta_Configuracoes()
        OPERACAO_ENTRADA_PADRAO = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Operacao_Entrada)
        OPERACAO_SAIDA_PADRAO = Classe_Financeiro_Credito_Lancamento_Filtro.Ordem_De(Detalhe_Operacao_Saida)
    End Sub

    ''' <summary>Writes the settings; Aguardar is kept for the callers (the writing is always done at once).</summary>
    Public Sub Salvar_Configuracoes(Optional Aguardar As Boolean = True)
        Gravar_Lista_Sync()
    End Sub

End Class
