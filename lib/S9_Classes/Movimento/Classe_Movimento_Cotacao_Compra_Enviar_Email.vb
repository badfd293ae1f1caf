Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

''' <summary>
''' The e-mail asking a supplier of the purchase quotation for his prices: the products of the quotation (code,
''' name, colour, size, quantity) within the layout chosen, sent with the server settings chosen to the supplier
''' Ordem_Fornecedor, who is then marked as sent (Email_Enviado "S"; the quotation's Gravar keeps it).
''' </summary>
Public Class Classe_Movimento_Cotacao_Compra_Enviar_Email

    Private ReadOnly _Controlador_Cotacao As Classe_Movimento_Cotacao_Compra

    Public Sub New(Controlador_Cotacao As Classe_Movimento_Cotacao_Compra)
        _Controlador_Cotacao = Controlador_Cotacao
        Permissoes = New Permissoes_Email("Tela_Cotacao_Compra", If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem)))
        Dim Codigo = Classe_Configuracoes_Email_Layout.Codigo_Tipo(Enumerador.Tipo_Tela_Email.Cotacao_Compra)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Lista_Layouts = Contexto.Set(Of Configuracoes_Email_Layout)().AsNoTracking().Where(Function(L) L.Codigo_Configuracao = Codigo).OrderBy(Function(L) L.Nome_Configuracao).ToList()
            Lista_Configuracoes = Contexto.Set(Of Configuracoes_Email)().AsNoTracking().OrderBy(Function(C) C.Ordem).ToList()
            Dim Padrao = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, 0, Enumerador.Tipo_Tela_Email.Cotacao_Compra)
            If Padrao IsNot Nothing Then Ordem_Configuracao_Email_Layout = Padrao.Ordem
        End Using
        If Lista_Configuracoes.Count > 0 Then Ordem_Configuracao_Email = Lista_Configuracoes(0).Ordem
    End Sub

    ''' <summary>The layouts of the quotation e-mails and the server settings to choose from (the default layout and the first server chosen).</summary>
    Public Property Lista_Layouts As List(Of Configuracoes_Email_Layout)
    Public Property Lista_Configuracoes As List(Of Configuracoes_Email)

    ''' <summary>What the employee may do with the quotation's e-mails.</summary>
    Public Property Permissoes As Permissoes_Email

    ''' <summary>The layout of the e-mail (0: the default one of the quotations).</summary>
    Public Property Ordem_Configuracao_Email_Layout As Integer

    ''' <summary>The server settings (0: the first there is).</summary>
    Public Property Ordem_Configuracao_Email As Integer

    ''' <summary>The supplier the next Enviar_Email goes to.</summary>
    Public Property Ordem_Fornecedor As Integer

    ''' <summary>The body of the e-mail: the quotation's description and its products, one a line.</summary>
    Public Function Texto_Produtos() As String
        Dim Linhas As New List(Of String) From {"Cotação: " & _Controlador_Cotacao.Linha.Descricao, ""}
        For Each Item In _Controlador_Cotacao.Controlador_Cotacao_Prod_Serv.Itens
            Dim Grade = String.Join(" ", {Item.Cores_Nome, Item.Tamanhos_Nome}.Where(Function(T) Not String.IsNullOrWhiteSpace(T)))
            Linhas.Add(Item.Prod_Serv_Codigo & " - " & Item.Prod_Serv_Nome & If(Grade = "", "", " (" & Grade & ")") & " - quantidade: " & Item.Quantidade.ToString("N" & CInt(Item.Qtde_Fracionada_Casas_Decimais)))
        Next
        Return String.Join(vbCrLf, Linhas)
    End Function

    ''' <summary>Sends the supplier Ordem_Fornecedor the products of the quotation and marks him as sent.</summary>
    Public Sub Enviar_Email()
        If Not Permissoes.PERMITE_ENVIAR_EMAIL Then Throw New Campo_Incorreto("E-mail", "O funcionário não tem permissão para enviar e-mail.")
        Dim Fornecedor = _Controlador_Cotacao.Controlador_Cotacao_Fornecedores.Itens.FirstOrDefault(Function(F) F.Ordem_Fornecedor = Ordem_Fornecedor)
        If Fornecedor Is Nothing Then Throw New Campo_Obrigatorio_Branco("Fornecedor", "O fornecedor não está na cotação.")
        If String.IsNullOrWhiteSpace(Fornecedor.Cli_For_Email) Then Throw New Campo_Incorreto("E-mail", "O fornecedor " & Fornecedor.Cli_For_Codigo & " - " & Fornecedor.Cli_For_Nome & " não possui e-mail cadastrado.")
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Config = Classe_Configuracoes_Email.Configuracao_Ou_Primeira(Contexto, Ordem_Configuracao_Email)
            If Config Is Nothing Then Throw New Campo_Obrigatorio_Branco("Config. de E-mail", "Não há configuração de e-mail cadastrada.")
            Dim Layout = Classe_Configuracoes_Email_Layout.Layout_Ou_Padrao(Contexto, Ordem_Configuracao_Email_Layout, Enumerador.Tipo_Tela_Email.Cotacao_Compra)
            Dim Assunto = If(Layout Is Nothing OrElse String.IsNullOrEmpty(Layout.Nome_Configuracao), "Cotação de compra", Layout.Nome_Configuracao)
            Dim Corpo = Classe_Configuracoes_Email_Layout.Texto_Com_Layout(Layout, Texto_Produtos())
            For Each Destino In Fornecedor.Cli_For_Email.Split({";"c}, StringSplitOptions.RemoveEmptyEntries).Select(Function(E) E.Trim()).Where(Function(E) E <> "")
                Using Cliente = Classe_Configuracoes_Email.Cliente_Smtp(Config), Mensagem = Classe_Configuracoes_Email.Nova_Mensagem(Config, Destino, Assunto, Corpo)
                    Classe_Configuracoes_Email.Enviar(Config, Cliente, Mensagem)
                End Using
            Next
        End Using
        Fornecedor.Email_Enviado = True
    End Sub

End Class
