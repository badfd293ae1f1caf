Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Relatorios
Imports S9_Classe_Dados

''' <summary>
''' The margins of the letters to the tab account customers (screen Tela_Carta_Cliente_Conta_Caderno), in centimetres,
''' kept per branch: the top one (its kind, TIPO_MARGEM_SUPERIOR, a Tipo_Margem code) and the left one.
''' </summary>
Public Class Classe_Financeiro_Conta_Caderno_Carta_Email_Configuracoes
    Inherits Classe_Configuracoes_Filtros

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ordem_De(Ambiente.Filial_Atual.Instancia), 0,
                   "CARTA_CONTA_CADERNO", "", Not String.IsNullOrWhiteSpace(Ambiente.Banco_Dados.Conexao_Shop9))
    End Sub

    Public Property MARGEM_SUPERIOR As Decimal
        Get
            Return Ler(2D)
        End Get
        Set(value As Decimal)
            Gravar(value)
        End Set
    End Property

    Public Property TIPO_MARGEM_SUPERIOR As String
        Get
            Return Ler(CStr(JaltaRio_Funcoes.Ex_Enumeradores.Ler_Codigo(Tipo_Margem.AUTOMATICO)))
        End Get
        Set(value As String)
            Gravar(value)
        End Set
    End Property

    Public Property MARGEM_ESQUERDA As Decimal
        Get
            Return Ler(1D)
        End Get
        Set(value As Decimal)
            Gravar(value)
        End Set
    End Property

    ''' <summary>Writes the margins; Recarregar reads them again afterwards.</summary>
    Public Sub Salvar_Configuracoes(Recarregar As Boolean)
        Gravar_Lista()
        If Recarregar Then Carregar_Campos()
    End Sub

End Class
