Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Permissao
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Utilitarios_Dados

''' <summary>
''' A withdrawal (sangria) from a cash register: what it holds (Atualizar_Valores: the money received less
''' paid and less earlier withdrawals, the open card slips and cheques received in it, the vouchers), what is taken
''' (Valor_Retirar of the money, and all the slips, cheques or vouchers when Retirar_*), and Confirmar, which writes
''' it (table Caixas_Sangria) and moves the slips and cheques to the register withdrawals go to. An employee without
''' the permission needs one who has it to authorise (Ordem_Funcionario_Sangria).
''' </summary>
Public Class Classe_Sangria_Caixa_v2
    Inherits BindableBase

    Private _Valor_Retirar As Decimal

    Public ReadOnly Property Detalhe_Caixa As New Detalhes_Sub_Tabela(Of Caixas, Caixas_Sangria)(Ambiente.Banco_Dados.Conexao_Shop9, "Codigo", "Nome", "Ordem")
    ''' <summary>The register (its withdrawal settings).</summary>
    Public ReadOnly Property Controlador_Caixa As New Classe_Caixas

    Public Property Valor_Disponivel As Decimal
    Public Property Valor_Cartoes As Decimal
    Public Property Valor_Cheques As Decimal
    Public Property Valor_Vales As Decimal
    Public Property Retirar_Cartoes As Boolean
    Public Property Retirar_Cheques As Boolean
    Public Property Retirar_Vales As Boolean
    ''' <summary>The employee who authorised the withdrawal (0: the one logged in does it on his own permission).</summary>
    Public Property Ordem_Funcionario_Sangria As Integer

    Public Sub New(Optional Ordem_Caixa As Integer = 0)
        If Ordem_Caixa = 0 Then Exit Sub
        Detalhe_Caixa.Valor_Salvar = Ordem_Caixa
        Controlador_Caixa.Acha1(Ordem_Caixa, True)
        Atualizar_Valores()
    End Sub

    Public Property Valor_Retirar As Decimal
        Get
            Return _Valor_Retirar
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Retirar, value)
        End Set
    End Property

    Private ReadOnly Property Ordem_Caixa As Integer
        Get
            Return If(Detalhe_Caixa.Valor_Salvar Is Nothing OrElse Not IsNumeric(Detalhe_Caixa.Valor_Salvar), 0, CInt(Detalhe_Caixa.Valor_Salvar))
        End Get
    End Property

    Private Shared ReadOnly Tipos_Cartao As List(Of String) = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cartao()
    Private Shared ReadOnly Tipos_Cheque As List(Of String) = Classe_Financeiro_Contas_Filtros_v2.Codigos_Cheque()

    Private Function Contas_Do_Caixa(Contexto As S9DbContext, Tipos As List(Of String)) As IQueryable(Of Financeiro_Contas)
        Dim Caixa = Ordem_Caixa
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Aberto = Classe_Financeiro_Contas_Filtros_v2.Codigo(Situacao_Conta.Em_Aberto)
        Return Contexto.Set(Of Financeiro_Contas)().Where(Function(C) C.Ordem_Caixa = Caixa AndAlso C.Pagar_Receber = Receber AndAlso
                                                                       C.Situacao = Aberto AndAlso Tipos.Contains(C.Tipo))
    End Function

    ''' <summary>Reads what the register holds now.</summary>
    Public Sub Atualizar_Valores()
        Dim Caixa = Ordem_Caixa
        Dim Receber = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Receber)
        Dim Pagar = Classe_Financeiro_Contas_Filtros_v2.Codigo(Pagar_Receber.Pagar)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Recebimentos = Contexto.Set(Of Financeiro_Formas_Recebimento_Pagamento_v2)().Where(Function(R) R.Ordem_Caixa = Caixa).ToList()
            Dim Sangrias = Contexto.Set(Of Caixas_Sangria)().Where(Function(S) S.Ordem_Caixa = Caixa OrElse S.Ordem_Caixa_Destino = Caixa).ToList()
            Dim Dinheiro = Recebimentos.Where(Function(R) R.Pagar_Receber = Receber).Sum(Function(R) R.Dinheiro_Valor - R.Troco) -
                           Recebimentos.Where(Function(R) R.Pagar_Receber = Pagar).Sum(Function(R) R.Dinheiro_Valor - R.Troco) +
                           Sangrias.Where(Function(S) S.Ordem_Caixa_Destino = Caixa).Sum(Function(S) S.Valor_Dinheiro) -
                           Sangrias.Where(Function(S) S.Ordem_Caixa = Caixa).Sum(Function(S) S.Valor_Dinheiro)
            Dim Vales = Recebimentos.Where(Function(R) R.Pagar_Receber = Receber).Sum(Function(R) R.Vale_Valor) -
                        Recebimentos.Where(Function(R) R.Pagar_Receber = Pagar).Sum(Function(R) R.Vale_Valor) +
                        Sangrias.Where(Function(S) S.Ordem_Caixa_Destino = Caixa).Sum(Function(S) S.Valor_Vales) -
                        Sangrias.Where(Function(S) S.Ordem_Caixa = Caixa).Sum(Function(S) S.Valor_Vales)
            Valor_Disponivel = Math.Max(Dinheiro, 0D)
            Valor_Vales = Math.Max(Vales, 0D)
            Valor_Cartoes = If(Contas_Do_Caixa(Contexto, Tipos_Cartao).Sum(Function(C) CType(C.Valor_Total, Decimal?)), 0D)
            Valor_Cheques = If(Contas_Do_Caixa(Contexto, Tipos_Cheque).Sum(Function(C) CType(C.Valor_Total, Decimal?)), 0D)
        End Using
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>Clears what was asked to be taken and the authorisation.</summary>
    Public Sub Limpar_Valores()
        Valor_Retirar = 0
        Retirar_Cartoes = False
        Retirar_Cheques = False
        Retirar_Vales = False
        Ordem_Funcionario_Sangria = 0
        Envia_Propriedade_Alterada("")
    End Sub

    ''' <summary>
    ''' Checks what is taken: something (Campo_Obrigatorio_Branco, field Valor), no more money than the register
    ''' holds (Valor_Fora_Limites).
    ''' </summary>
    Public Sub Validar()
        If Valor_Retirar <= 0 AndAlso Not (Retirar_Cartoes AndAlso Valor_Cartoes > 0) AndAlso Not (Retirar_Cheques AndAlso Valor_Cheques > 0) AndAlso
           Not (Retirar_Vales AndAlso Valor_Vales > 0) Then
            Throw New Campo_Obrigatorio_Branco("Valor", "Informe o que retirar do caixa.")
        End If
        If Valor_Retirar > Valor_Disponivel Then
            Throw New Valor_Fora_Limites("Valor", 0D, Valor_Disponivel, "O valor a retirar não pode passar do disponível em dinheiro (R$ " & Valor_Disponivel.ToString("#,##0.00") & ").")
        End If
    End Sub

    ''' <summary>
    ''' Writes the withdrawal (Validar first): raises Funcionario_Acao_Nao_Permitada when the employee logged in may
    ''' not withdraw and nobody authorised it; the slips and cheques taken move to the register withdrawals go to.
    ''' </summary>
    Public Sub Confirmar()
        Validar()
        Dim Usuario As Integer = If(Ambiente.Usuario_Atual.Instancia Is Nothing, 0, CInt(Ambiente.Usuario_Atual.Instancia.Ordem))
        If Ordem_Funcionario_Sangria = 0 AndAlso Not New Permissoes("Tela_Mov_Caixa", Usuario, "FIN_MOVIMENTO_CAIXA_SANGRIA").Valor_Boolean("FIN_MOVIMENTO_CAIXA_SANGRIA") Then
            Throw New Funcionario_Acao_Nao_Permitada("Sangria", "O funcionário não tem permissão para fazer a sangria do caixa. Peça a liberação a quem tenha.")
        End If
        Transferir(If(Controlador_Caixa.Linha Is Nothing, 0, Controlador_Caixa.Linha.Ordem_Caixa_Sangria), Usuario)
    End Sub

    ''' <summary>
    ''' Moves what is taken (Valor_Retirar of the money; the slips, cheques and vouchers asked for) to the register
    ''' Destino, written as a withdrawal (Caixas_Sangria) by the employee Usuario.
    ''' </summary>
    Public Sub Transferir(Destino As Integer, Usuario As Integer)
        Using Contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)
            Dim Tipos As New List(Of String)
            If Retirar_Cartoes Then Tipos.AddRange(Tipos_Cartao)
            If Retirar_Cheques Then Tipos.AddRange(Tipos_Cheque)
            If Tipos.Count > 0 Then
                For Each Conta In Contas_Do_Caixa(Contexto, Tipos).ToList()
                    Conta.Ordem_Caixa = Destino
                Next
            End If
            Contexto.Set(Of Caixas_Sangria)().Add(New Caixas_Sangria With {
                .Ordem_Caixa = Ordem_Caixa, .Ordem_Caixa_Destino = Destino, .Ordem_Funcionario = Usuario, .Ordem_Funcionario_Liberou = Ordem_Funcionario_Sangria,
                .Data = Date.Now, .Valor_Dinheiro = Valor_Retirar, .Valor_Cartoes = If(Retirar_Cartoes, Valor_Cartoes, 0D),
                .Valor_Cheques = If(Retirar_Cheques, Valor_Cheques, 0D), .Valor_Vales = If(Retirar_Vales, Valor_Vales, 0D)})
            Contexto.SaveChanges()
        End Using
    End Sub

End Class
