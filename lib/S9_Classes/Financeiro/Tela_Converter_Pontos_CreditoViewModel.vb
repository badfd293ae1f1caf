Imports System.Threading.Tasks
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRio_Funcoes.JaltaRio.ViewModel
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao

Namespace ViewModel.Tela_Converter_Pontos_Credito

    ''' <summary>
    ''' The conversion of a customer's loyalty points into credit with the company (Tela_Converter_Pontos_Credito), at the
    ''' branch chosen. Verificar reads the customer's points balance into the points to convert; Confirmar turns the points
    ''' typed into a credit entry of their value (the loyalty settings' Pontos_Para_Um_Real) on the fixed account of the
    ''' customers' credit with the company, and takes them off the customer's points. Limpar starts again.
    ''' </summary>
    Public Class Tela_Converter_Pontos_CreditoViewModel
        Inherits AsyncViewModel

        Public Event Gerou_Credito()
        Public Event Limpou()
        Public Event Verificou()

        ''' <summary>The branch: its number (Ordem) typed, its names read.</summary>
        Public Class Filial
            Inherits BindableBase

            Private _Ordem As Integer
            Public Property Ordem As Integer
                Get
                    Return _Ordem
                End Get
                Set(value As Integer)
                    SetProperty(_Ordem, value)
                    Dim Linha As Filiais = Nothing
                    If value > 0 Then
                        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
                            Linha = Contexto.Set(Of Filiais)().AsNoTracking().FirstOrDefault(Function(F) F.Ordem = value)
                        End Using
                    End If
                    Nome = If(Linha Is Nothing, "", Linha.Razao_Social)
                    Nome_Fantasia = If(Linha Is Nothing, "", Linha.Nome)
                End Set
            End Property

            Private _Nome As String = ""
            Public Property Nome As String
                Get
                    Return _Nome
                End Get
                Set(value As String)
                    SetProperty(_Nome, value)
                End Set
            End Property

            Private _Nome_Fantasia As String = ""
            Public Property Nome_Fantasia As String
                Get
                    Return _Nome_Fantasia
                End Get
                Set(value As String)
                    SetProperty(_Nome_Fantasia, value)
                End Set
            End Property
        End Class

        ''' <summary>The customer chosen in the search: his Ordem, code and name (Preenchendo_Manual while the screen fills them).</summary>
        Public Class Cliente
            Inherits BindableBase

            Private _Preenchendo_Manual As Boolean
            Public Property Preenchendo_Manual As Boolean
                Get
                    Return _Preenchendo_Manual
                End Get
                Set(value As Boolean)
                    SetProperty(_Preenchendo_Manual, value)
                End Set
            End Property

            Private _Chave_Primaria As Object
            Public Property Chave_Primaria As Object
                Get
                    Return _Chave_Primaria
                End Get
                Set(value As Object)
                    SetProperty(_Chave_Primaria, value)
                End Set
            End Property

            Private _Chave_Unica As Object
            Public Property Chave_Unica As Object
                Get
                    Return _Chave_Unica
                End Get
                Set(value As Object)
                    SetProperty(_Chave_Unica, value)
                End Set
            End Property

            Private _Detalhe As String = ""
            Public Property Detalhe As String
                Get
                    Return _Detalhe
                End Get
                Set(value As String)
                    SetProperty(_Detalhe, value)
                End Set
            End Property
        End Class

        ''' <summary>The points to convert.</summary>
        Public Class Conversao
            Inherits BindableBase

            Private _Pontos_Converter_Credito As Decimal
            Public Property Pontos_Converter_Credito As Decimal
                Get
                    Return _Pontos_Converter_Credito
                End Get
                Set(value As Decimal)
                    SetProperty(_Pontos_Converter_Credito, value)
                End Set
            End Property
        End Class

        Public ReadOnly Property Detalhe_Filial As New Filial
        Public ReadOnly Property Detalhe_Cli_For As New Cliente
        Public ReadOnly Property Entidade As New Conversao

        Public ReadOnly Property Verificar_Click As New Comando(Sub() Rodar(AddressOf Verificar))
        Public ReadOnly Property Confirmar As New Comando(Sub() Rodar(AddressOf Converter))
        Public ReadOnly Property Limpar As New Comando(Sub() Rodar(AddressOf Limpar_Tela))

        Public Sub New()
            If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Ordem = Ambiente.Filial_Atual.Instancia.Ordem
        End Sub

        ''' <summary>Runs the work on the screen's thread; its error goes to Ocorreu_Erro.</summary>
        Private Sub Rodar(Trabalho As Action)
            Executar(Function()
                         Trabalho()
                         Return Task.CompletedTask
                     End Function)
        End Sub

        Private ReadOnly Property Ordem_Cli_For As Integer
            Get
                Return CInt(Val(If(Detalhe_Cli_For.Chave_Primaria, 0)))
            End Get
        End Property

        Private Sub Validar()
            If Detalhe_Filial.Ordem = 0 OrElse Detalhe_Filial.Nome_Fantasia = "" Then Throw New Campo_Obrigatorio_Branco("Filial", "Informe a filial.")
            If Ordem_Cli_For = 0 Then Throw New Campo_Obrigatorio_Branco("Cliente", "Informe o cliente.")
        End Sub

        Private Function Configuracoes() As Classe_Configuracoes_Fidelidade
            Dim Lidas As New Classe_Configuracoes_Fidelidade
            Lidas.Pesquisar(NameOf(Lidas.Validade_Pontos) & "," & NameOf(Lidas.Pontos_Para_Um_Real))
            Return Lidas
        End Function

        ''' <summary>The customer's points balance becomes the points to convert.</summary>
        Public Sub Verificar()
            Validar()
            Entidade.Pontos_Converter_Credito = Classe_Financeiro_Pontos_Lancamento.Saldo_Cliente(Ordem_Cli_For, Configuracoes:=Configuracoes())
            RaiseEvent Verificou()
        End Sub

        ''' <summary>
        ''' The value in reais of the points converted: the points over the points that make one real, to the cent. The
        ''' points must be above zero and no more than the customer's balance, and the settings must say how many points
        ''' make one real.
        ''' </summary>
        Public Shared Function Valor_Credito(Pontos As Decimal, Saldo As Decimal, Pontos_Para_Um_Real As Decimal) As Decimal
            If Pontos <= 0 Then Throw New Campo_Obrigatorio_Branco("Pontos a converter", "Informe os pontos a converter.")
            If Pontos > Saldo Then Throw New Campo_Incorreto("Pontos a converter", "O saldo de pontos do cliente (" & Saldo.ToString("N3") & ") é menor que os pontos a converter.")
            If Pontos_Para_Um_Real <= 0 Then Throw New Exception("Informe na configuração da fidelidade quantos pontos valem um real.")
            Return Math.Round(Pontos / Pontos_Para_Um_Real, 2, MidpointRounding.AwayFromZero)
        End Function

        ''' <summary>
        ''' Writes the credit entry of the points' value for the customer (Classe_Financeiro_Credito_Lancamento, the account
        ''' the company owes him), then the points entry that takes the points off his balance.
        ''' </summary>
        Public Sub Converter()
            Validar()
            Dim Lidas = Configuracoes()
            Dim Pontos = Entidade.Pontos_Converter_Credito
            Dim Valor = Valor_Credito(Pontos, Classe_Financeiro_Pontos_Lancamento.Saldo_Cliente(Ordem_Cli_For, Configuracoes:=Lidas), Lidas.Pontos_Para_Um_Real)
            Dim Descricao = "Conversão de " & Pontos.ToString("N3") & " pontos de fidelidade em crédito"

            Dim Credito As New Classe_Financeiro_Credito_Lancamento
            Credito.Detalhe_Filial.Valor_Salvar = Detalhe_Filial.Ordem
            Credito.Detalhe_Cli_For.Valor_Salvar = Ordem_Cli_For
            Credito.Detalhe_Plano_Contas3.Valor_Chave = Ex_Enumeradores.Ler_Codigo(Plano_Contas3_Fixos.Credito_de_Clientes_com_Empresa)
            Credito.Acao_Valor_Movimentado = Credito_Fornecedor_Acao_Valor_Movimentado.Pagamento_Cliente_Para_Empresa
            Credito.Nova_Linha()
            Credito.Linha.Valor = Valor
            Credito.Linha.Descricao = Descricao
            Credito.Gravar_Linha()

            Dim Lancamento As New Classe_Financeiro_Pontos_Lancamento(Tela_De_Origem.Tela_Fid_Ponto_Lanc)
            Lancamento.Detalhe_Filial.Valor_Salvar = Detalhe_Filial.Ordem
            Lancamento.Detalhe_Cli_For.Valor_Salvar = Ordem_Cli_For
            Lancamento.Descricao = Descricao
            Lancamento.Valor_Dif = "-"
            Lancamento.Valor = Pontos
            Lancamento.Gravar_Linha()

            RaiseEvent Gerou_Credito()
        End Sub

        ''' <summary>The customer and the points cleared; the branch is the current one again.</summary>
        Public Sub Limpar_Tela()
            Detalhe_Cli_For.Chave_Primaria = Nothing
            Detalhe_Cli_For.Chave_Unica = Nothing
            Detalhe_Cli_For.Detalhe = ""
            Entidade.Pontos_Converter_Credito = 0D
            If Ambiente.Filial_Atual.Instancia IsNot Nothing Then Detalhe_Filial.Ordem = Ambiente.Filial_Atual.Instancia.Ordem
            RaiseEvent Limpou()
        End Sub

    End Class

End Namespace
