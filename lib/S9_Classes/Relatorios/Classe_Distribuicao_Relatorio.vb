Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' Report of the distribution of the goods over the branches: the filters (the branch, required, and the supplier, all
''' when none; Mostrar lists the products without stock too). Pesquisar_Distribuicao validates them and raises
''' Pesquisa_Concluida, after which the screen reads the stocks (Classe_Distribuicao_Sub_Relatorio); Abrir_Relatorio
''' prints them under each product.
''' </summary>
Public Class Classe_Distribuicao_Relatorio
    Inherits BindableBase

    Public Event Pesquisa_Concluida As Pesquisa_ConcluidaEventHandler

    Private Shared ReadOnly Property Conexao As String
        Get
            Return Ambiente.Banco_Dados.Conexao_Shop9
        End Get
    End Property

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Conexao, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For)(Conexao, "Codigo", "Nome", "Ordem")

    Private _Mostrar As Boolean
    ''' <summary>The products without stock in any branch are listed too.</summary>
    Public Property Mostrar As Boolean
        Get
            Return _Mostrar
        End Get
        Set(value As Boolean)
            SetProperty(_Mostrar, value)
        End Set
    End Property

    ''' <summary>The branch is required; Pesquisa_Concluida follows.</summary>
    Public Sub Pesquisar_Distribuicao()
        If Chave_Filtro(Detalhe_Filial) = 0 Then Throw New Campo_Obrigatorio_Branco("Filial", "O campo 'Filial' deve ser preenchido.")
        RaiseEvent Pesquisa_Concluida(Me, New Pesquisa_ConcluidaEventArgs(0, Nothing))
    End Sub

    ''' <summary>Prints the stocks read, under each product: the branch chosen first, then the others.</summary>
    Public Sub Abrir_Relatorio(Lista As List(Of Linha_Distribuicao))
        Dim Modelo As New Modelo_Relatorio("Distribuição de Mercadorias") With {.Campo_Grupo = "Produto", .Titulo_Grupo = "Produto: "}
        Modelo.Coluna("Filial", "Filial").Coluna("Estoque", "Estoque", "N3", True)
        Modelo.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Modelo.Filtro("Filial", Detalhe_Filial.Valor_Detalhe)
        Modelo.Filtro("Fornecedor", Detalhe_Fornecedor.Valor_Detalhe)
        Relatorio.Aplica_Imagem(Modelo.Imagem, Modelo.Imagem.Location, Modelo.Imagem.Size)
        Relatorio.Abrir(Lista, Modelo)
    End Sub

End Class
