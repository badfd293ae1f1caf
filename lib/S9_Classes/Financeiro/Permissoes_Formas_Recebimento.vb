Imports S9_Ambiente.Enumerador.Financeiro
Imports S9_Classe_Dados

''' <summary>
''' The forms of payment a sale may be received in, as a customer's register (Cli_For.Compra_*) or the price
''' tables of its items allow them: cards (agreement, credit, debit), cheques (on sight, pre-dated) and
''' installments (boleto, carnê, carteira). Everything is allowed until told otherwise; Validar says whether the
''' permissions count at all (a sale whose items have no price table leaves it off).
''' </summary>
Public Class Permissoes_Formas_Recebimento

    Public Property Validar As Boolean = True
    Public Property Compra_Cartao_Convenio As Boolean = True
    Public Property Compra_Cartao_Credito As Boolean = True
    Public Property Compra_Cartao_Debito As Boolean = True
    Public Property Compra_Cheque As Boolean = True
    Public Property Compra_Cheque_Pre As Boolean = True
    Public Property Compra_Parcelado_Boleto As Boolean = True
    Public Property Compra_Parcelado_Carne As Boolean = True
    Public Property Compra_Parcelado_Carteira As Boolean = True

    ''' <summary>A form is allowed only when every price table of the sale allows it; the permissions then count.</summary>
    Public Sub Transfere_Configuracoes_Tabela_Preco(Tabelas As IEnumerable(Of Tabelas_Preco))
        Dim Lista = If(Tabelas, New Tabelas_Preco() {}).ToList()
        Compra_Cartao_Convenio = Lista.All(Function(T) T.Compra_Cartao_Convenio)
        Compra_Cartao_Credito = Lista.All(Function(T) T.Compra_Cartao_Credito)
        Compra_Cartao_Debito = Lista.All(Function(T) T.Compra_Cartao_Debito)
        Compra_Cheque = Lista.All(Function(T) T.Compra_Cheque)
        Compra_Cheque_Pre = Lista.All(Function(T) T.Compra_Cheque_Pre)
        Compra_Parcelado_Boleto = Lista.All(Function(T) T.Compra_Parcelado_Boleto)
        Compra_Parcelado_Carne = Lista.All(Function(T) T.Compra_Parcelado_Carne)
        Compra_Parcelado_Carteira = Lista.All(Function(T) T.Compra_Parcelado_Carteira)
        Validar = True
    End Sub

    ''' <summary>Whether the kind of account Tipo may be received (always, when Validar is off or Tipo is no card, cheque or installment).</summary>
    Public Function Permite(Tipo As Tipos_Conta) As Boolean
        If Not Validar Then Return True
        Select Case Tipo
            Case Tipos_Conta.Cart_o_de_Conv_nio, Tipos_Conta.Convenio : Return Compra_Cartao_Convenio
            Case Tipos_Conta.Cart_o_de_Cr_dito, Tipos_Conta.Cartoes : Return Compra_Cartao_Credito
            Case Tipos_Conta.Cart_o_de_D_bito : Return Compra_Cartao_Debito
            Case Tipos_Conta.Cheque, Tipos_Conta.Cheque_A_Vista : Return Compra_Cheque
            Case Tipos_Conta.Cheque_Pre, Tipos_Conta.Cheque_Prazo : Return Compra_Cheque_Pre
            Case Tipos_Conta.Boleto : Return Compra_Parcelado_Boleto
            Case Tipos_Conta.Carne, Tipos_Conta.Carnê : Return Compra_Parcelado_Carne
            Case Tipos_Conta.Carteira, Tipos_Conta.Receber, Tipos_Conta.Duplicata : Return Compra_Parcelado_Carteira
            Case Else : Return True
        End Select
    End Function

End Class
