Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' Generates the bank slips of receivables (accounts of kind Boleto or Carnê): each account's slip takes the
''' data of its bank account (bank, agency, account, wallet, beneficiary code, texts), of its branch (the
''' beneficiary) and of its customer (the payer); an account without our number gets the next one of its bank
''' account. A slip whose bank account registers its slips by CNAB (Layout_Cnab) gets its CNAB record (one per
''' account, kept until it is sent), which Gravar_Remessa sends in the bank account's remittance file. The slips go
''' to Boletos.Lista_Boletos, and Abrir_Boletos prints them with the slip (or booklet) layout. Progress, problems found (Erro / Revisou_Boleto, one line per account refused) and the end
''' (Concluido / Terminou, when some slip was made) are raised as events and handed to the callbacks given.
''' </summary>
Public Class Classe_Gera_Boletos

    ''' <summary>A slip made for an account.</summary>
    Public Class Boleto_Gerado
        Public Property Ordem_Conta As Integer
        Public Property Boleto As JaltaRio_Boletos.Boleto
        ''' <summary>The CNAB record of the slip; Nothing when its bank account makes no remittance.</summary>
        Public Property Registro_Cnab As Financeiro_Contas_Cnab
    End Class

    Public Event Erro(Erros As List(Of String))
    Public Event Revisou_Boleto(Erros As List(Of String))
    Public Event Concluido()
    Public Event Terminou()
    Public Event Progresso(Porcentagem_Concluida As Integer, Posicao_Atual As Integer, Total As Integer)

    ''' <summary>The slips made, in the list the layouts print (Lista_Boletos).</summary>
    Public ReadOnly Property Boletos As New JaltaRio_Boletos.Classe_Gerar_Boletos
    Public ReadOnly Property Processados As New List(Of Boleto_Gerado)
    ''' <summary>The slips are printed as a payment booklet (Carne_Laser) instead of one slip a page.</summary>
    Public Property Carne As Boolean

    Private ReadOnly _Contas As New List(Of Integer)
    Private ReadOnly _Texto As String = ""
    Private ReadOnly _Conexao As String
    Private ReadOnly _Callback_Erro As Action(Of List(Of String))
    Private ReadOnly _Callback_Concluido As Action
    Private ReadOnly _Callback_Progresso As Action(Of Integer, Integer, Integer)

    Public Sub New()
    End Sub

    ''' <summary>The slips of the accounts listed by a controller of accounts (each row's Ordem), with the demonstrative text Texto.</summary>
    Public Sub New(Controlador_Contas As Object, Texto As String)
        For Each Conta In CType(Controlador_Contas.Lista, IEnumerable)
            _Contas.Add(CInt(Conta.Ordem))
        Next
        _Texto = If(Texto, "")
    End Sub

    ''' <summary>A generator reading the accounts of the database Conexao; Carne: the slips are printed as a booklet.</summary>
    Public Sub New(Conexao As String, Carne As Boolean)
        _Conexao = Conexao
        Me.Carne = Carne
    End Sub

    ''' <summary>A generator whose problems, end and progress go to the callbacks given.</summary>
    Public Sub New(Callback_Erro As Action(Of List(Of String)), Callback_Concluido As Action, Callback_Progresso As Action(Of Integer, Integer, Integer))
        _Callback_Erro = Callback_Erro
        _Callback_Concluido = Callback_Concluido
        _Callback_Progresso = Callback_Progresso
    End Sub

    Public Shared Function Novo_Gerador() As Classe_Gera_Boletos
        Return New Classe_Gera_Boletos
    End Function

    ''' <summary>Generates the slip of one account.</summary>
    Public Sub Gerar_Boletos(Conta As Integer, Tela_Origem As Tela_De_Origem, Optional Texto As String = "")
        Gerar_Boletos(New List(Of Integer) From {Conta}, Tela_Origem, Texto)
    End Sub

    ''' <summary>
    ''' Generates the slips of the accounts Contas (Ordem), in that order; Texto, when given, is the demonstrative
    ''' text of every slip instead of the bank account's. Booklets (Carne) when called from the booklet screens.
    ''' </summary>
    Public Sub Gerar_Boletos(Contas As IEnumerable(Of Integer), Tela_Origem As Tela_De_Origem, Optional Texto As String = "")
        Carne = Carne OrElse Tela_Origem = Tela_De_Origem.Cadastro_Carnes
        Dim Erros = Gerar(Contas.ToList(), If(String.IsNullOrEmpty(Texto), _Texto, Texto),
                          Sub(Posicao, Total) Avisar_Progresso(CInt(Posicao * 100 / Total), Posicao, Total))
        Finalizar(Erros)
    End Sub

    ''' <summary>
    ''' Generates on another thread the slips of the accounts given to the constructor: Progresso receives the
    ''' percent done, the total, the slips made and those still queued; Concluido runs at the end when some slip
    ''' was made, Erro with the problems found.
    ''' </summary>
    Public Function Processar_Thread_v2(Progresso As Action(Of Integer, Integer, Integer, Integer), Concluido As Func(Of Object), Erro As Action(Of List(Of String))) As Task
        Return Task.Run(
            Sub()
                Dim Erros = Gerar(_Contas, _Texto,
                                  Sub(Posicao, Total)
                                      Dim Porcentagem = CInt(Posicao * 100 / Total)
                                      Avisar_Progresso(Porcentagem, Posicao, Total)
                                      If Progresso IsNot Nothing Then Progresso(Porcentagem, Total, Posicao, Total - Posicao)
                                  End Sub)
                If Erros.Count > 0 AndAlso Erro IsNot Nothing Then Erro(Erros)
                If Processados.Count > 0 AndAlso Concluido IsNot Nothing Then Concluido()
                Finalizar(Erros)
            End Sub)
    End Function

    ''' <summary>Opens the slips made (as a booklet when Carne), in a preview or straight to the printer.</summary>
    Public Sub Abrir_Boletos(Optional Imprimir_Direto As Boolean = False)
        Dim Modelo As Modelo_Relatorio = If(Carne, CType(New Carne_Laser, Modelo_Relatorio), New Boleto_Laser)
        Relatorio.Abrir(Boletos.Lista_Boletos, Modelo, Imprimir_Direto, Classe_Configuracao_Impressoras.Impressoes.Padrao, Nothing, If(Carne, "Carnês", "Boletos"))
    End Sub

    Private Sub Avisar_Progresso(Porcentagem As Integer, Posicao As Integer, Total As Integer)
        RaiseEvent Progresso(Porcentagem, Posicao, Total)
        If _Callback_Progresso IsNot Nothing Then _Callback_Progresso(Porcentagem, Posicao, Total)
    End Sub

    Private Sub Finalizar(Erros As List(Of String))
        If Erros.Count > 0 Then
            RaiseEvent Erro(Erros)
            RaiseEvent Revisou_Boleto(Erros)
            If _Callback_Erro IsNot Nothing Then _Callback_Erro(Erros)
        End If
        If Processados.Count > 0 Then
            RaiseEvent Concluido()
            RaiseEvent Terminou()
            If _Callback_Concluido IsNot Nothing Then _Callback_Concluido()
        End If
    End Sub

    ''' <summary>Makes the slips of the accounts in one context; the problems, one line per account refused.</summary>
    Private Function Gerar(Contas As List(Of Integer), Texto As String, Avancou As Action(Of Integer, Integer)) As List(Of String)
        Dim Erros As New List(Of String)
        If Contas.Count = 0 Then Return Erros
        Dim Boletos_Carnes = Classe_Financeiro_Contas_Filtros_v2.Codigos_Carne()
        Boletos_Carnes.Add(Classe_Financeiro_Contas_Filtros_v2.Codigo(Tipos_Conta.Boleto))

        Using Contexto = S9DbContext.Conectar(If(_Conexao, Ambiente.Banco_Dados.Conexao_Shop9), Ambiente.Banco_Dados.Caminho_ArqID)
            For Posicao = 1 To Contas.Count
                Dim Ordem = Contas(Posicao - 1)
                Try
                    Dim Conta = Contexto.Set(Of Financeiro_Contas)().FirstOrDefault(Function(C) C.Ordem = Ordem)
                    If Conta Is Nothing Then Throw New InvalidOperationException("conta não encontrada.")
                    If Not Boletos_Carnes.Contains(Conta.Tipo) AndAlso Not Boletos_Carnes.Contains(Conta.Tipo_Conta) Then
                        Throw New InvalidOperationException("a conta não é um boleto.")
                    End If
                    Dim Conta_Bancaria = Contexto.Set(Of Contas_Bancarias)().FirstOrDefault(Function(C) C.Ordem = Conta.Ordem_Conta_Bancaria)
                    If Conta_Bancaria Is Nothing Then Throw New InvalidOperationException("a conta não tem conta bancária.")
                    Dim Banco = Contexto.Set(Of Bancos)().FirstOrDefault(Function(B) B.Ordem = Conta_Bancaria.Ordem_Banco)
                    Dim Codigo_Banco As Integer
                    If Banco Is Nothing OrElse Not Integer.TryParse(Banco.Codigo, Codigo_Banco) OrElse
                       Not [Enum].IsDefined(GetType(JaltaRio_Boletos.Bancos), Codigo_Banco) Then
                        Throw New InvalidOperationException("o banco da conta bancária " & Conta_Bancaria.Nome & " não emite boletos.")
                    End If
                    Dim Filial = Contexto.Set(Of Filiais)().FirstOrDefault(Function(F) F.Ordem = Conta.Ordem_Filial)
                    Dim Cliente = Contexto.Set(Of Cli_For)().FirstOrDefault(Function(C) C.Ordem = Conta.Ordem_Cli_For)
                    If Cliente Is Nothing Then Throw New InvalidOperationException("a conta não tem cliente.")

                    If String.IsNullOrWhiteSpace(Conta.Nosso_Numero) Then
                        Conta.Nosso_Numero = Proximo_Nosso_Numero(Conta_Bancaria.Nosso_Numero)
                        Conta_Bancaria.Nosso_Numero = Conta.Nosso_Numero
                    End If

                    Dim Slip = Montar_Boleto(CType(Codigo_Banco, JaltaRio_Boletos.Bancos), Conta, Conta_Bancaria, Filial, Cliente, Texto)
                    Slip.Calcular_Codigo_de_Barras()
                    Dim Registro = Registro_Cnab(Contexto.Set(Of Financeiro_Contas_Cnab)(), Conta, Conta_Bancaria)
                    Contexto.SaveChanges()
                    Boletos.Lista_Boletos.Add(Slip)
                    Processados.Add(New Boleto_Gerado With {.Ordem_Conta = Ordem, .Boleto = Slip, .Registro_Cnab = Registro})
                Catch ex As Exception When TypeOf ex Is InvalidOperationException OrElse TypeOf ex Is ArgumentException OrElse TypeOf ex Is NotSupportedException
                    Erros.Add("Conta " & Ordem & ": " & ex.Message)
                End Try
                Avancou(Posicao, Contas.Count)
            Next
        End Using
        Return Erros
    End Function

    ''' <summary>
    ''' The CNAB record of the account's slip when its bank account registers slips by CNAB (Layout_Cnab 240 or 400):
    ''' the account's record not yet sent, else a new one in Registros; Nothing otherwise.
    ''' </summary>
    Public Shared Function Registro_Cnab(Registros As System.Data.Entity.IDbSet(Of Financeiro_Contas_Cnab), Conta As Financeiro_Contas, Conta_Bancaria As Contas_Bancarias) As Financeiro_Contas_Cnab
        If Not JaltaRio_Boletos.Remessa_Cnab.Layouts.Contains(Conta_Bancaria.Layout_Cnab) Then Return Nothing
        Dim Ordem_Conta = Conta.Ordem
        Dim Registro = Registros.FirstOrDefault(Function(R) R.Ordem_Financeiro_Contas = Ordem_Conta AndAlso R.Numero_Remessa = 0)
        If Registro Is Nothing Then
            Registro = New Financeiro_Contas_Cnab With {.Ordem_Financeiro_Contas = Ordem_Conta, .Data_Geracao = Date.Now}
            Registros.Add(Registro)
        End If
        Registro.Ordem_Conta_Bancaria = Conta_Bancaria.Ordem
        Registro.Layout = Conta_Bancaria.Layout_Cnab
        Return Registro
    End Function

    ''' <summary>Sends the CNAB records of the slips made in their bank accounts' remittance files (Classe_Financeiro_Contas_Boletos.Gravar_Remessa).</summary>
    Public Sub Gravar_Remessa()
        Dim Ids = Processados.Where(Function(P) P.Registro_Cnab IsNot Nothing).Select(Function(P) P.Registro_Cnab.OID).ToList()
        If Ids.Count > 0 Then Classe_Financeiro_Contas_Boletos.Enviar_Remessa(Ids, _Conexao)
    End Sub

    ''' <summary>The our number after Ultimo (its digits plus one, same length); "1" when there is none.</summary>
    Public Shared Function Proximo_Nosso_Numero(Ultimo As String) As String
        Dim Digitos = JaltaRio_Funcoes.Extensoes_String.Somente_Numeros(If(Ultimo, ""))
        If Digitos = "" Then Return "1"
        Return (Decimal.Parse(Digitos) + 1).ToString().PadLeft(Digitos.Length, "0"c)
    End Function

    ''' <summary>
    ''' The slip of an account: beneficiary (the branch on the bank account), payer (the customer, at its billing
    ''' address when it has one) and title (value, dates, our number, texts of the bank account and customer).
    ''' </summary>
    Public Shared Function Montar_Boleto(Banco As JaltaRio_Boletos.Bancos, Conta As Financeiro_Contas, Conta_Bancaria As Contas_Bancarias,
                                         Filial As Filiais, Cliente As Cli_For, Texto As String) As JaltaRio_Boletos.Boleto
        Dim Slip As New JaltaRio_Boletos.Boleto With {.Banco = Banco}
        With Slip.Beneficiario_Info
            .Banco_Tipo = CInt(Banco)
            .Agencia = If(Conta_Bancaria.Agencia, "")
            .Conta = If(Conta_Bancaria.Numero_Conta, "")
            .Digito_Agencia = If(Conta_Bancaria.Digito_Agencia, "")
            .Digito_Conta = If(Conta_Bancaria.Digito_Conta, "")
            .Digito_Agencia_Conta = If(Conta_Bancaria.Digito_Agencia_Conta, "")
            .Carteira = If(Conta_Bancaria.Carteira, "")
            .Codigo = If(Conta_Bancaria.Codigo_Beneficiario, "")
            If Filial IsNot Nothing Then
                .Nome = If(Filial.Nome, "")
                .Documento = If(Filial.CNPJ, "")
                .Cidade = If(Filial.Cidade, "")
                .UF = If(Filial.UF, "")
            End If
        End With
        Dim Cobranca = Not String.IsNullOrWhiteSpace(Cliente.Endereco_Cob)
        With Slip.Pagador_Info
            .Nome = If(Cliente.Nome, "")
            .Documento = If(String.IsNullOrWhiteSpace(Cliente.CNPJ), If(Cliente.CPF, ""), Cliente.CNPJ)
            .Endereco_Logradouro = If(If(Cobranca, Cliente.Endereco_Cob, Trim(Cliente.Endereco & " " & Cliente.Numero)), "")
            .Bairro = If(If(Cobranca, Cliente.Bairro_Cob, Cliente.Bairro), "")
            .Cidade = If(If(Cobranca, Cliente.Cidade_Cob, Cliente.Cidade), "")
            .UF = If(If(Cobranca, Cliente.Estado_Cob, Cliente.Estado), "")
            .Cep = If(If(Cobranca, Cliente.CEP_Cob, Cliente.CEP), "")
        End With
        With Slip.Boleto_Info
            .Valor_Documento = Conta.Valor_Total
            .Nosso_Numero = Conta.Nosso_Numero
            .Data_Vencimento = If(Conta.Data_Vencimento, Date.Today)
            .Data_Documento = If(Conta.Data_Emissao, Date.Today)
            .Numero_Documento = Conta.Ordem.ToString()
            .Quantidade = 1
            .Demonstrativo = Juntar(If(String.IsNullOrEmpty(Texto), Conta_Bancaria.Texto_Demonstrativo, Texto), Cliente.Mensagem_Boleto)
            .Instrucoes = Juntar(Conta_Bancaria.Texto_Instrucao, Cliente.Instrucao1, Cliente.Instrucao2)
            .Valor_Desconto = Conta.Valor_Desconto
            .Valor_Mora_Multa = Conta.Valor_Juros + Conta.Valor_Multa
        End With
        Return Slip
    End Function

    Private Shared Function Juntar(ParamArray Linhas As String()) As String
        Return String.Join(vbCrLf, Linhas.Where(Function(L) Not String.IsNullOrWhiteSpace(L)))
    End Function

End Class
