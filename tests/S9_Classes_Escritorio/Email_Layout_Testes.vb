Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Excecao.Excecoes.Validacao
Imports Xunit

Public Class Email_Layout_Testes

    <Fact>
    Public Sub Layout_De_Email_Exige_Tipo_Nome_E_Assunto_E_Guarda_O_Tipo_Pelo_Codigo()
        Dim Codigo = Classe_Configuracoes_Email_Layout.Codigo_Tipo(Enumerador.Tipo_Tela_Email.DAV_OS)
        Assert.Equal(CStr(CInt(Enumerador.Tipo_Tela_Email.DAV_OS)), Codigo)

        Assert.Equal("Tela", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Email_Layout.Validar(New Configuracoes_Email_Layout With {.Nome_Configuracao = "Padrão", .Assunto = "Pedido"})).Nome_Campo)
        Assert.Equal("Nome", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Email_Layout.Validar(New Configuracoes_Email_Layout With {.Codigo_Configuracao = Codigo, .Nome_Configuracao = " ", .Assunto = "Pedido"})).Nome_Campo)
        Assert.Equal("Assunto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Classe_Configuracoes_Email_Layout.Validar(New Configuracoes_Email_Layout With {.Ordem = 4, .Codigo_Configuracao = Codigo, .Nome_Configuracao = "Padrão"})).Nome_Campo)
        Classe_Configuracoes_Email_Layout.Validar(New Configuracoes_Email_Layout With {.Codigo_Configuracao = Codigo, .Nome_Configuracao = "Padrão", .Assunto = "Pedido"})
    End Sub

    ''' <summary>
    ''' The '+' panel writes the new layout with its name alone; its subject is typed after, on the layouts screen, whose
    ''' Gravar asks for it.
    ''' </summary>
    <Fact>
    Public Sub Layout_Novo_E_Gravado_Pelo_Nome_E_Recebe_O_Assunto_Depois()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Layouts As New Classe_Configuracoes_Email_Layout
                Layouts.Nova_Linha(Enumerador.Tipo_Tela_Email.DAV_OS)
                Layouts.Linha.Nome_Configuracao = "Orçamento"
                Layouts.Gravar_Linha(True, False)
                Assert.Equal("Assunto", Assert.Throws(Of Campo_Obrigatorio_Branco)(Sub() Layouts.Gravar_Linha(True)).Nome_Campo)
                Layouts.Linha.Assunto = "Seu orçamento"
                Layouts.Gravar_Linha(True)
            End Sub)
        Assert.Equal("Orçamento", Servidor.Inserida("Configuracoes_Email_Layout")("Nome_Configuracao"))
        Assert.Contains("Seu orçamento", Servidor.Atualizada("Configuracoes_Email_Layout").Values)
    End Sub

    ''' <summary>
    ''' An e-mail step's '+' opens the layouts screen on its kind (Editar_Layout(Financeiro, 0): the kind, then no layout), with
    ''' layout 4 of the kind Vendas on the server: a new layout of the kind Financeiro (code 4) is written, not layout 4.
    ''' </summary>
    <Fact>
    Public Sub Passo_De_Email_Abre_Um_Layout_Novo_Do_Seu_Tipo()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Layouts As New Classe_Configuracoes_Email_Layout
                Layouts.Setar_Linha(Enumerador.Tipo_Tela_Email.Financeiro, False, True, Nothing)
                Layouts.Setar_Linha(0)
                Assert.Equal({"0", "4"}, {CStr(Layouts.Linha.Ordem), Layouts.Linha.Codigo_Configuracao})
                Layouts.Linha.Nome_Configuracao = "Cobrança"
                Layouts.Gravar_Linha(True)
            End Sub, New Dictionary(Of String, IEnumerable) From {
                {"Configuracoes_Email_Layout", {New Configuracoes_Email_Layout With {.Ordem = 4, .Codigo_Configuracao = "12", .Nome_Configuracao = "Venda", .Assunto = "Sua compra"}}}})
        Assert.Equal("4", Servidor.Inserida("Configuracoes_Email_Layout")("Codigo_Configuracao"))
    End Sub

    ''' <summary>
    ''' The layouts screen from the menu: its new layout, before any is chosen, takes the kind chosen in 'Tela' (Financeiro),
    ''' and its name typed on the '...' panel writes it of that kind.
    ''' </summary>
    <Fact>
    Public Sub Tela_De_Layouts_Comeca_Num_Layout_Novo_Do_Tipo_Escolhido()
        Dim Servidor = Consultas_Traduzidas_Testes.Servidor(
            Sub()
                Dim Layouts As New Classe_Configuracoes_Email_Layout
                Assert.Equal(0, Layouts.Linha.Ordem)
                Layouts.Pesquisar(Enumerador.Tipo_Tela_Email.Financeiro)
                Layouts.Linha.Nome_Configuracao = "Lembrete"
                Layouts.Gravar_Linha(True)
            End Sub)
        Assert.Equal("4", Servidor.Inserida("Configuracoes_Email_Layout")("Codigo_Configuracao"))
    End Sub

End Class
