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
            Linhas = _Controlador_Cotacao.Controlador_Cotacao_Fornecedores.Itens.ToList()
        Else
            Layout = New Modelo_Relatorio("Cotação de Compra - Produtos")
            Layout.Coluna("Prod_Serv_Codigo", "Código").Coluna("Prod_Serv_Nome", "Produto").Coluna("Cores_Nome", "Cor").Coluna("Tamanhos_Nome", "Tamanho").
                Coluna("Quantidade", "Quantidade", "N3", True)
            Linhas = _Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Itens.ToList()
        End If
        Layout.Cabecalho.Add(New Campo_Relatorio() With {.Text = Ambiente.Sistema.Nome_Empresa})
        Layout.Filtro("Cotação", Cotacao.Descricao)
        Layout.Filtro("Início", Cotacao.Data_Inicio, "dd/MM/yyyy")
        Layout.Filtro("Fim", Cotacao.Data_Fim, "dd/MM/yyyy")
        Relatorio.Abrir(Linhas, Layout)
    End Sub

End Class
