Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filter of the product's batches and series searches of the product register: the branch whose rows are
''' listed (Detalhe_Filial; none: every branch). Gravar_Lista keeps it for the user; Limpar_Propriedades clears it.
''' </summary>
Public Class Classe_Configuracoes_Filtros_ProdServ_Filial
    Inherits Classe_Configuracoes_Filtros

    ''' <summary>Tela: the name the filter is kept under (one per search).</summary>
    Public Sub New(Tela As String)
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Tela, "", True)
        Dim Filial = Valor_Campo_Tipado("Ordem_Filial", 0)
        If Filial <> 0 Then Detalhe_Filial.Valor_Salvar = Filial
        AddHandler Detalhe_Filial.Valor_SalvarChanged, Sub() Valor_Campo("Ordem_Filial") = Ordem_Filial
    End Sub

    ''' <summary>The branch whose rows are listed (none: all).</summary>
    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    ''' <summary>The Ordem of the chosen branch (0: all).</summary>
    Public ReadOnly Property Ordem_Filial As Integer
        Get
            Return If(IsNumeric(Detalhe_Filial.Valor_Salvar), CInt(Detalhe_Filial.Valor_Salvar), 0)
        End Get
    End Property

    ''' <summary>Back to every branch.</summary>
    Public Sub Limpar_Propriedades()
        Detalhe_Filial.Inicializar()
        Valor_Campo("Ordem_Filial") = 0
    End Sub

End Class
