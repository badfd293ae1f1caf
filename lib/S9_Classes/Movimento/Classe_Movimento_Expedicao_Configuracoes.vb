Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The settings of the expedition screen, kept per branch (EXPEDICAO): whether the sales search also
''' offers the sales whose finance is not effected. Salvar_Configuracoes writes them;
''' Cancela_Alteracoes drops the changes.
''' </summary>
Public Class Classe_Movimento_Expedicao_Configuracoes
    Inherits Classe_Configuracoes

    Public Sub New()
        MyBase.New(S9DbContext.Conexao, Ambiente.Banco_Dados.Caminho_ArqID, If(Ambiente.Filial_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Filial_Atual.Instancia.Ordem)),
                   "EXPEDICAO", "EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO", False, True)
    End Sub

    ''' <summary>The sales search also offers the sales whose finance is not effected.</summary>
    Public Property EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO As Boolean
        Get
            Dim Linha_Config = Configuracao("EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO")
            Return Linha_Config IsNot Nothing AndAlso String.Equals(Linha_Config.Configuracao_Bool1, Boolean.TrueString, StringComparison.OrdinalIgnoreCase)
        End Get
        Set(value As Boolean)
            Configuracao("EXIBIR_SAIDAS_SEM_FINANCEIRO_EFETIVADO") = New Configuracoes With {.Configuracao_Bool1 = value.ToString()}
        End Set
    End Property

End Class
