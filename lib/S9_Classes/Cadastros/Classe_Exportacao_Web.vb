Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Utilitarios_Dados

''' <summary>
''' The web export of products and customers (screen Tela_Exportacao_Web): the kind of each export (the codes of
''' Opcoes_Produtos_Exportar_Web and Opcoes_Clientes_Exportar_Web), the branch, the price table, the periods and the
''' folder the files go to. The kinds hold only NaoExporta and no file of the export is described, so Exportar
''' exports nothing: it raises Concluiu_Exportacao saying neither products nor customers were exported.
''' </summary>
Public Class Classe_Exportacao_Web
    Inherits BindableBase

    Public Event Concluiu_Exportacao(Exportou_Prod_Serv As Boolean, Exportou_Cli_For As Boolean)

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")

    Public Property Tipo_Exportacao_Produto As Integer
    Public Property Tipo_Exportacao_Cliente As Integer
    Public Property Tipo_Preco As Integer
    Public Property Data_Incial_Produto As Date?
    Public Property Data_Final_Produto As Date?
    Public Property Data_Inicial_Cliente As Date?
    Public Property Data_Final_Cliente As Date?
    Public Property Exporta_Todos_Prod_Serv As Boolean

    Private _Caminho_Da_Exportacao As String = ""
    Public Property Caminho_Da_Exportacao As String
        Get
            Return _Caminho_Da_Exportacao
        End Get
        Set(value As String)
            SetProperty(_Caminho_Da_Exportacao, value)
        End Set
    End Property

    Public Sub Exportar()
        RaiseEvent Concluiu_Exportacao(False, False)
    End Sub

    ''' <summary>Removes the files the export wrote: Exportar writes none.</summary>
    Public Sub Excluir_Arquivos()
    End Sub

End Class
