Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The filters of the stock counts search, kept per branch and user: the employee who created the counts listed
''' (Detalhe_Funcionario; none: every count). Gravar_Lista keeps the one chosen for the next searches, Limpa_Propriedades
''' goes back to every count.
''' </summary>
Public Class Classe_Configuracoes_Filtros_Contagem_Estoque
    Inherits Classe_Configuracoes_Filtros

    Public Const Nome_Tela_Padrao As String = "Busca_Contagem_Estoque"

    ''' <summary>The employee who created the counts listed.</summary>
    Public ReadOnly Property Detalhe_Funcionario As New Detalhes_Sub_Tabela(Of Funcionarios)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Apelido", "Ordem")

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID, Ambiente.Filial_Atual.Instancia.Ordem, Ambiente.Usuario_Atual.Instancia.Ordem, Nome_Tela_Padrao, "", True)
        If Ordem_Funcionario <> 0 Then Detalhe_Funcionario.Valor_Salvar = Ordem_Funcionario
    End Sub

    ''' <summary>The employee (Ordem) stored for the search (0: none).</summary>
    Public Property Ordem_Funcionario As Integer
        Get
            Return Valor_Campo_Tipado("Ordem_Funcionario", 0)
        End Get
        Set(value As Integer)
            Valor_Campo("Ordem_Funcionario") = value
        End Set
    End Property

    ''' <summary>The employee chosen in the panel (Ordem; 0: none).</summary>
    Public ReadOnly Property Funcionario_Escolhido As Integer
        Get
            Dim Valor = Detalhe_Funcionario.Valor_Salvar
            Return If(Valor Is Nothing OrElse Not IsNumeric(Valor), 0, CInt(Valor))
        End Get
    End Property

    ''' <summary>Keeps the employee chosen for the next searches.</summary>
    Public Overrides Sub Gravar_Lista()
        Ordem_Funcionario = Funcionario_Escolhido
        MyBase.Gravar_Lista()
    End Sub

    ''' <summary>Back to every count: no employee.</summary>
    Public Sub Limpa_Propriedades()
        Detalhe_Funcionario.Inicializar()
        Ordem_Funcionario = 0
    End Sub

End Class
