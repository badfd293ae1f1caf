Imports JaltaRio_Classe_Dados

''' <summary>
''' The change applied to every employee goal of a sales goal at once: raise or lower
''' (Tipo_Alteracao, one of Tipos) by a percentage (Valor_Alteracao).
''' </summary>
Public Class Classe_Meta_Vendas_Editar
    Inherits BindableBase

    Public Const Aumentar As String = "Aumentar"
    Public Const Diminuir As String = "Diminuir"

    ''' <summary>The changes offered.</summary>
    Public ReadOnly Property Tipos As String() = {Aumentar, Diminuir}

    Private _Tipo_Alteracao As String = ""
    Public Property Tipo_Alteracao As String
        Get
            Return _Tipo_Alteracao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Alteracao, value)
        End Set
    End Property

    Private _Valor_Alteracao As Decimal
    ''' <summary>The percentage of the change.</summary>
    Public Property Valor_Alteracao As Decimal
        Get
            Return _Valor_Alteracao
        End Get
        Set(value As Decimal)
            SetProperty(_Valor_Alteracao, value)
        End Set
    End Property

    ''' <summary>
    ''' Throws Campo_Obrigatorio_Branco ("Alteração") without a change chosen and Campo_Incorreto
    ''' ("Reajuste") for a percentage not above zero, or of 100 or more when lowering.
    ''' </summary>
    Public Sub Validar()
        If String.IsNullOrWhiteSpace(Tipo_Alteracao) Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Obrigatorio_Branco("Alteração")
        If Valor_Alteracao <= 0 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Reajuste", "Informe o percentual do reajuste.")
        If Tipo_Alteracao = Diminuir AndAlso Valor_Alteracao >= 100 Then Throw New S9_Excecao.Excecoes.Validacao.Campo_Incorreto("Reajuste", "A redução deve ser menor que 100%.")
    End Sub

    ''' <summary>The goal after the change, rounded to cents.</summary>
    Public Function Reajustar(Meta As Decimal) As Decimal
        Dim Fator = If(Tipo_Alteracao = Diminuir, 1D - Valor_Alteracao / 100D, 1D + Valor_Alteracao / 100D)
        Return Math.Round(Meta * Fator, 2, MidpointRounding.AwayFromZero)
    End Function

End Class
