Imports S9_Ambiente
Imports S9_Classe_Dados

''' <summary>
''' The company data of the carrier being edited (table Frete_Transportadora, one row per carrier
''' freight): read and written with it by Classe_Frete_Transportadora; Gerar_Cli_For makes a
''' customer/supplier register of type carrier from it.
''' </summary>
Public Class Classe_Transportadora
    Inherits S9Classe_Dados(Of Frete_Transportadora)

    Public Sub New()
        MyBase.New(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
    End Sub

    ''' <summary>A new carrier: a company of Brazil.</summary>
    Public Overrides Sub Nova_Linha()
        MyBase.Nova_Linha()
        Linha.Fisica_Juridica = "J"
    End Sub

    ''' <summary>Reads the data of the carrier freight Ordem_Frete (a new row when it has none).</summary>
    Public Sub Acha1_Frete(Ordem_Frete As Integer)
        If Ordem_Frete = 0 OrElse Not Acha1(Function(T) T.Ordem_Frete = Ordem_Frete, Nothing, True) Then
            Nova_Linha()
            Linha.Ordem_Frete = Ordem_Frete
        End If
    End Sub

    ''' <summary>
    ''' Makes a customer/supplier register of type carrier ("T") with the carrier's name, documents,
    ''' phone and address, of code Codigo when Informar_Codigo (else the next free one), and links it
    ''' to the carrier. Throws Campo_Incorreto when the carrier is not saved or the code is in use.
    ''' </summary>
    Public Sub Gerar_Cli_For(Informar_Codigo As Boolean, Codigo As Long)
        If Linha Is Nothing OrElse Linha.Ordem_Frete = 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "Grave a transportadora antes de criar o cliente/fornecedor.")
        Dim Frete As Frete
        Using Contexto = S9DbContext.Conectar(Conexao, Caminho_ArqID)
            Dim Ordem_Frete = Linha.Ordem_Frete
            Frete = Contexto.Set(Of Frete)().AsNoTracking().First(Function(F) F.Ordem = Ordem_Frete)
        End Using

        Dim Cadastro As New Classe_Cli_For(True)
        ' The carrier has no RG, class or delivery address to give, so the register's settings do not require them of it.
        Cadastro.Configuracao.OBRIGATORIO_RG = False
        Cadastro.Configuracao.OBRIGATORIO_CLASSE_CLIENTE = False
        Cadastro.Configuracao.OBRIGATORIO_ENDERECO_ENTREGA = False
        Cadastro.Nova_Linha()
        Cadastro.Linha.Tipo = "T"
        If Informar_Codigo Then
            If Cadastro.Busca_Codigo_Repetido(Codigo) <> "" Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Código", "O código " & Codigo & " já está em uso por outro cliente/fornecedor.")
            Cadastro.Linha.Codigo = Codigo.ToString()
        Else
            Dim Faixa = Cadastro.Configuracao.Faixa_Codigo("T")
            Cadastro.Proximo_Codigo(Faixa.Item2, Faixa.Item1)
        End If
        With Cadastro.Linha
            .Nome = Frete.Nome
            .Fisica_Juridica = Linha.Fisica_Juridica
            .CPF = Linha.CPF
            .CNPJ = Linha.CNPJ
            .Fone_1 = Linha.Telefone
            .CEP = Linha.CEP
            .Endereco = Linha.Endereco
            .Numero = Linha.Numero
            .Complemento = Linha.Complemento
            .Bairro = Linha.Bairro
            .Cidade = Linha.Cidade
            .Estado = Linha.Estado
        End With
        ' The register writes the branch of its branch box (Classe_Cli_For.Gravar_Linha): the carrier's is the current one.
        Cadastro.Detalhe_Filial.Valor_Salvar = Ambiente.Filial_Atual.Instancia.Ordem
        Cadastro.Gravar_Linha()

        Linha.Ordem_Cli_For = Cadastro.Linha.Ordem
        Gravar_Linha()
    End Sub

End Class
