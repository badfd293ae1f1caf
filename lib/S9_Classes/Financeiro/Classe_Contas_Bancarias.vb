Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' The bank accounts register (table Contas_Bancarias, screen Tela_Contas_Bancarias): code, name, bank, branch
''' and account numbers, the supplier the bank's charges are payable to (Detalhe_Fornecedor), the slip settings
''' (layout, beneficiary branch, wallet, our number, beneficiary code, payment place), the plan of accounts of the
''' fees of CNAB returns, and the employees who alone may move the account when it is restricted
''' (Controlador_Funcionarios_Contas_Bancarias).
''' </summary>
Public Class Classe_Contas_Bancarias
    Inherits Classe_Financeiro_Cadastro_Base(Of Contas_Bancarias)

    Public ReadOnly Property Detalhe_Filial As New Detalhes_Sub_Tabela(Of Filiais, Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Banco As New Detalhes_Sub_Tabela(Of Bancos, Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Fornecedor As New Detalhes_Sub_Tabela(Of Cli_For, Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Filial_Boleto As New Detalhes_Sub_Tabela(Of Filiais, Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Detalhe_Plano3_Cnab As New Detalhes_Sub_Tabela(Of Plano_Contas3, Contas_Bancarias)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    Public ReadOnly Property Controlador_Funcionarios_Contas_Bancarias As New Classe_Contas_Bancarias_Funcionarios

    ''' <summary>The slip layouts the boleto tab offers for Layout_Boleto: those of the banks whose slips are made.</summary>
    Public ReadOnly Property Layouts_Boleto As String() = [Enum].GetNames(GetType(JaltaRio_Boletos.Bancos))

    ''' <summary>The buttons of the employees list that act on its rows (remove) have rows to act on.</summary>
    Public ReadOnly Property Habilita_Botoes_Lista_Funcionarios As Boolean
        Get
            Return Controlador_Funcionarios_Contas_Bancarias.Funcionarios.Count > 0
        End Get
    End Property

    Private Shared Function Ordem(Detalhe As Detalhes_Sub_Tabela) As Integer
        Return CInt(Val(If(Detalhe.Valor_Salvar, 0)))
    End Function

    Public Overrides Property Linha As Contas_Bancarias
        Get
            Return MyBase.Linha
        End Get
        Set(value As Contas_Bancarias)
            MyBase.Linha = value
            If value Is Nothing Then Exit Property
            Detalhe_Filial.Valor_Salvar = value.Ordem_Filial
            Detalhe_Banco.Valor_Salvar = value.Ordem_Banco
            Detalhe_Fornecedor.Valor_Salvar = value.Ordem_Fornecedor
            Detalhe_Filial_Boleto.Valor_Salvar = value.Ordem_Filial_Boleto
            Detalhe_Plano3_Cnab.Valor_Salvar = value.Ordem_Plano_Contas3_Cnab
            Controlador_Funcionarios_Contas_Bancarias.Carregar(value.Ordem)
            Envia_Propriedade_Alterada("Habilita_Botoes_Lista_Funcionarios")
        End Set
    End Property

    ''' <summary>
    ''' Puts the next code into the account being edited: the first free one of the code range of the register's
    ''' settings (Classe_Contas_Bancarias_Configuracoes) when it has one, otherwise the greatest plus one.
    ''' </summary>
    Public Overloads Function Proximo_Codigo() As Long
        Dim Configuracao As New Classe_Contas_Bancarias_Configuracoes
        If Configuracao.Faixa_Fim <= 0 Then Return Proximo_Codigo(0)
        Dim Usados As New List(Of Long)
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            For Each Codigo In Contexto.Set(Of Contas_Bancarias)().Select(Function(C) C.Codigo).ToList()
                If IsNumeric(Codigo) Then Usados.Add(CLng(Codigo))
            Next
        End Using
        Dim Livre = Classe_Contas_Bancarias_Configuracoes.Primeiro_Livre(Configuracao.Faixa_Inicio, Configuracao.Faixa_Fim, Usados)
        If Livre = 0 Then Throw New InvalidOperationException("Não há mais códigos livres na faixa de " & Configuracao.Faixa_Inicio & " a " & Configuracao.Faixa_Fim & ".")
        If Linha IsNot Nothing Then Linha.Codigo = Livre.ToString()
        Return Livre
    End Function

    ''' <summary>The name of another account with the code Codigo, or "" when no other account has it.</summary>
    Public Shadows Function Busca_Codigo_Repetido(Codigo As Object) As String
        Return Nome_Codigo_Repetido(Codigo)
    End Function

    ''' <summary>Puts the values of the sub-tables on the account being edited.</summary>
    Private Sub Atribuir_Detalhes()
        Linha.Ordem_Filial = Ordem(Detalhe_Filial)
        Linha.Ordem_Banco = Ordem(Detalhe_Banco)
        Linha.Ordem_Fornecedor = Ordem(Detalhe_Fornecedor)
        Linha.Ordem_Filial_Boleto = Ordem(Detalhe_Filial_Boleto)
        Linha.Ordem_Plano_Contas3_Cnab = Ordem(Detalhe_Plano3_Cnab)
    End Sub

    ''' <summary>
    ''' Raises Campo_Obrigatorio_Branco for the first field the account lacks: code, name, bank, branch (agência),
    ''' account number, supplier; with restricted movement, at least one employee; when the customers are
    ''' sent slips, the layout, beneficiary branch, wallet, our number, beneficiary code and payment place.
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Linha.Codigo) Then Throw New Campo_Obrigatorio_Branco("Código")
        If String.IsNullOrWhiteSpace(Linha.Nome) Then Throw New Campo_Obrigatorio_Branco("Nome")
        If Linha.Ordem_Banco = 0 Then Throw New Campo_Obrigatorio_Branco("Banco")
        If String.IsNullOrWhiteSpace(Linha.Agencia) Then Throw New Campo_Obrigatorio_Branco("Agência")
        If String.IsNullOrWhiteSpace(Linha.Numero_Conta) Then Throw New Campo_Obrigatorio_Branco("Conta")
        If Linha.Ordem_Fornecedor = 0 Then Throw New Campo_Obrigatorio_Branco("Fornecedor")
        If Linha.Restringir_Funcionarios AndAlso Controlador_Funcionarios_Contas_Bancarias.Funcionarios.Count = 0 Then
            Throw New Campo_Obrigatorio_Branco("Funcionários", "Informe os funcionários que podem movimentar a conta.")
        End If
        If Linha.Cliente_Gera_Boleto Then
            If String.IsNullOrWhiteSpace(Linha.Layout_Boleto) Then Throw New Campo_Obrigatorio_Branco("Layout")
            If Linha.Ordem_Filial_Boleto = 0 Then Throw New Campo_Obrigatorio_Branco("Filial Boleto")
            If String.IsNullOrWhiteSpace(Linha.Carteira) Then Throw New Campo_Obrigatorio_Branco("Carteira")
            If String.IsNullOrWhiteSpace(Linha.Nosso_Numero) Then Throw New Campo_Obrigatorio_Branco("Nosso Número")
            If String.IsNullOrWhiteSpace(Linha.Codigo_Beneficiario) Then Throw New Campo_Obrigatorio_Branco("Código do Beneficiário")
            If String.IsNullOrWhiteSpace(Linha.Local_Pagamento) Then Throw New Campo_Obrigatorio_Branco("Local de Pagamento")
        End If
    End Sub

    ''' <summary>Checks the account (Validar) and writes it with its employees.</summary>
    Public Overrides Sub Gravar_Linha()
        Atribuir_Detalhes()
        Validar()
        MyBase.Gravar_Linha()
        Controlador_Funcionarios_Contas_Bancarias.Gravar(Linha.Ordem)
        Envia_Propriedade_Alterada("Habilita_Botoes_Lista_Funcionarios")
    End Sub

    ''' <summary>Deletes the account and its list of employees.</summary>
    Public Overrides Sub Apagar_Linha()
        Dim Ordem_Conta = If(Linha Is Nothing, 0, Linha.Ordem)
        MyBase.Apagar_Linha()
        If Ordem_Conta <> 0 Then
            Controlador_Funcionarios_Contas_Bancarias.Carregar(0)
            Controlador_Funcionarios_Contas_Bancarias.Gravar(Ordem_Conta)
        End If
    End Sub

End Class
