Imports S9_Ambiente
Imports S9_Excecao.Excecoes.Validacao

''' <summary>The printed purchase quotation: its products (Tipo_Relatorio Produtos) or the suppliers asked (Fornecedores).</summary>
Public Class Classe_Movimento_Cotacao_Compra_Relatorio

    Public Enum Tipos_Relatorio
        Produtos
        Fornecedores
    End Enum

    Private ReadOnly _Controlador_Cotacao As Classe_Movimento_Cotacao_Compra

    Public Sub New(Controlador_Cotacao As Classe_Movimento_Cotacao_Compra)
        _Controlador_Cotacao = Controlador_Cotacao
    End Sub

    Public Property Tipo_Relatorio As Tipos_Relatorio = Tipos_Relatorio.Produtos

    Public ReadOnly Property Lista_Tipos_Relatorio As Tipos_Relatorio() = {Tipos_Relatorio.Produtos, Tipos_Relatorio.Fornecedores}

    ''' <summary>The lines by code or name; Trocar: the products' supplier code Tipo_Codigo_Trocar (1 to 6) for their own.</summary>
    Public ReadOnly Property Lista_Ordem As String() = {"Código", "Nome"}
    Public Property Ordem As String = "Código"
    Public Property Utilizar_Outro_Tipo_Codigo_Produto As Boolean
    Public Property Tipo_Codigo_Trocar As Integer = 1

    ''' <summary>Prints the quotation (it must have been written) as Tipo_Relatorio tells.</summary>
    Public Sub Imprimir()
        Dim Cotacao = _Controlador_Cotacao.Linha
        If Cotacao Is Nothing OrElse Cotacao.Ordem = 0 Then Throw New Campo_Incorreto("Cotação", "Grave a cotação antes de imprimi-la.")
        Dim Layout As Modelo_Relatorio
        Dim Linhas As IEnumerable
        If Tipo_Relatorio = Tipos_Relatorio.Fornecedores Then
            Layout = New Modelo_Relatorio("Cotação de Compra - Fornecedores")
            Layout.Coluna("Cli_For_Codigo", "Código").Coluna("Cli_For_Nome", "Fornecedor").Coluna("Cli_For_Fone_1", "Telefone").Coluna("Cli_For_Fone_2", "Telefone 2").
                Coluna("Cli_For_Email", "E-mail").Coluna("Email_Enviado", "Enviado")
            Dim Fornecedores = _Controlador_Cotacao.Controlador_Cotacao_Fornecedores.Itens
            Linhas = If(Ordem = "Nome", Fornecedores.OrderBy(Function(F) F.Cli_For_Nome), Fornecedores.OrderBy(Function(F) F.Cli_For_Codigo)).ToList()
        Else
            Layout = New Modelo_Relatorio("Cotação de Compra - Produtos")
            Layout.Coluna("Prod_Serv_Codigo", "Código").Coluna("Prod_Serv_Nome", "Produto").Coluna("Cores_Nome", "Cor").Coluna("Tamanhos_Nome", "Tamanho").
                Coluna("Quantidade", "Quantidade", "N3", True)
            Dim Itens = _Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Itens.ToList()
            Dim Codigo As Func(Of String, String) = Function(C) C
            If Utilizar_Outro_Tipo_Codigo_Produto Then
                Using Contexto = S9_Classe_Dados.S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                    Codigo = Classe_Inventario_Relatorio.Trocador(Contexto.Set(Of S9_Classe_Dados.Prod_Serv)().AsNoTracking(), Itens.Select(Function(I) I.Prod_Serv_Codigo), True, Tipo_Codigo_Trocar)
                End Using
            End If
            Linhas = Itens.Select(Function(I) New With {.Prod_Serv_Codigo = Codigo(I.Prod_Serv_Codigo), I.Prod_Serv_Nome, I.Cores_Nome, I.Tamanhos_Nome, I.Quantidade}).
                OrderBy(Function(I) If(Ordem = "Nome", I.Prod_Serv_Nome, I.Prod_Serv_Codigo)).ToList()
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Cotação", Cotacao.Descricao)
        Layout.Filtro("Início", Cotacao.Data_Inicio, "dd/MM/yyyy")
        Layout.Filtro("Fim", Cotacao.Data_Fim, "dd/MM/yyyy")
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
