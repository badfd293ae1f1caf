Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The issue of boletos and carnês (screen Tela_Emissao_Boletos_Carnes, J084): the branch, customer and bank account
''' chosen, what the screen prints (Emissao_Boleto: the boletos of accounts, else the carnês of a customer's
''' receivables, Lista_Carnes) and the carnê code printed up to (Ate).
''' </summary>
Public Class Classe_Emissao_Boletos_Carnes_Relatorio
    Inherits BindableBase

    Public Sub New(Tipo_Tela As Tipo_Tela_Emissao_Boleto_Carne)
        Me.Tipo_Tela = Tipo_Tela
    End Sub

    Public ReadOnly Property Tipo_Tela As Tipo_Tela_Emissao_Boleto_Carne

    ''' <summary>True on the boletos of accounts; False on the carnês of receivables.</summary>
    Public ReadOnly Property Emissao_Boleto As Boolean
        Get
            Return Tipo_Tela = Tipo_Tela_Emissao_Boleto_Carne.Tela_Boletos_Contas
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Cliente As New Detalhes_Sub_Tabela(Of Cli_For)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Conta_Bancaria As New Detalhes_Sub_Tabela(Of Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public ReadOnly Property Lista_Carnes As New List(Of Linha_Carne_Codigo_Barras)

    Private _Ate As String
    ''' <summary>The carnê code the printing goes up to.</summary>
    Public Property Ate As String
        Get
            Return _Ate
        End Get
        Set(value As String)
            SetProperty(_Ate, value)
        End Set
    End Property

    ''' <summary>The code of the last carnê listed (Nothing when none is).</summary>
    Public ReadOnly Property Codigo_Carne_Ate As String
        Get
            Return Lista_Carnes.Select(Function(C) C.Documento).LastOrDefault()
        End Get
    End Property

End Class
