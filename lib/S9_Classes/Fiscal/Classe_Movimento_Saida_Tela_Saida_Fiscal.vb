Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Classe_Dados

''' <summary>
''' The sale of the fiscal (front-of-store) screens, issued in the fiscal printer (ECF): the coupon of the sale is
''' totalled with the sale's discount and, when the sale is abandoned, cancelled after the screen agrees
''' (Antes_Cancela_Cupom_Fiscal). The card payment (TEF) asks the screen through the TEF_* events.
''' </summary>
Public Class Classe_Movimento_Saida_Tela_Saida_Fiscal
    Inherits Classe_Movimento_Saida_Tela_Saida

    ''' <summary>Before a coupon is cancelled: the screen confirms (and checks the permission); False stops it.</summary>
    Public Event Antes_Cancela_Cupom_Fiscal(ByRef Continuar As Boolean)
    ''' <summary>The card network asks the operator to confirm a message.</summary>
    Public Event TEF_Confirmar_Acao_Usuario(Mensagem As String)
    ''' <summary>The card receipt failed to print: the screen says whether to try again.</summary>
    Public Event TEF_Tentar_Novamente_Impressao(ByRef Continuar As Boolean)
    ''' <summary>A status line of the card transaction.</summary>
    Public Event TEF_Informar_Status(Mensagem As String)
    ''' <summary>The payment asks for the beneficiary entity (donations on the coupon).</summary>
    Public Event Chama_Tela_Entidade_Beneficiaria()

    Private _Cupom_Totalizado As Boolean
    Private _Cupom_Fechado As Boolean
    Private _Linha_Cupom As Movimento_Documentos_Fiscais

    Public Sub New()
        Me.New(Telas_Movimento.Saida_Fiscal)
    End Sub

    Public Sub New(Tipo_Tela As Telas_Movimento)
        MyBase.New(False, Tipo_Tela)
    End Sub

    ''' <summary>The coupon was totalled (no item may change any more).</summary>
    Public ReadOnly Property Cupom_Totalizado As Boolean
        Get
            Return _Cupom_Totalizado
        End Get
    End Property

    ''' <summary>The coupon was closed (paid) in the printer.</summary>
    Public ReadOnly Property Cupom_Fechado As Boolean
        Get
            Return _Cupom_Fechado
        End Get
    End Property

    ''' <summary>The fiscal document row of the sale's coupon.</summary>
    Public ReadOnly Property Linha_Cupom As Movimento_Documentos_Fiscais
        Get
            If _Linha_Cupom Is Nothing Then _Linha_Cupom = New Movimento_Documentos_Fiscais With {.Modelo = "2D", .Ordem_Movimento = If(Linha Is Nothing, 0, Linha.Ordem)}
            Return _Linha_Cupom
        End Get
    End Property

    ''' <summary>Totals the coupon of the sale in the printer with the sale's discount (an amount, not negative).</summary>
    Public Sub Totaliza_Cupom_Fiscal(Desconto As Decimal)
        If Not Controlador_Itens.Lista_Tem_Registros Then Throw New S9_Excecao.Excecoes.Validacao.Lista_Esta_Vazia("Itens")
        If Desconto < 0 Then Throw New ArgumentOutOfRangeException(NameOf(Desconto), "O desconto do cupom não pode ser negativo.")
        Impressora_Fiscal.Instancia.Totaliza_Cupom(Desconto)
        _Cupom_Totalizado = True
        Envia_Propriedade_Alterada("Cupom_Totalizado")
    End Sub

    ''' <summary>
    ''' Cancels the sale's coupon (the open one, or the one closed for this sale): True when cancelled, or when there is
    ''' none to cancel; False when the screen refused (Antes_Cancela_Cupom_Fiscal). The printer's errors are thrown.
    ''' </summary>
    Public Function Cancela_Cupom_Fiscal() As Boolean
        If Not Impressora_Fiscal.Instancia.Cupom_Aberto AndAlso Not _Cupom_Fechado Then Return True
        Dim Continuar As Boolean = True
        RaiseEvent Antes_Cancela_Cupom_Fiscal(Continuar)
        If Not Continuar Then Return False
        Impressora_Fiscal.Instancia.Cancela_Cupom()
        Linha_Cupom.Documento_Cancelado = True
        _Cupom_Totalizado = False
        _Cupom_Fechado = False
        Envia_Propriedade_Alterada("Cupom_Totalizado")
        Envia_Propriedade_Alterada("Cupom_Fechado")
        Return True
    End Function

End Class
