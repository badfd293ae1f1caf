Imports System.ComponentModel.DataAnnotations.Schema
Imports JaltaRio_Classe_Dados

''' <summary>
''' Row of the table View_Classe_Imposto_Operacao.
''' </summary>
Public Class View_Classe_Imposto_Operacao
    Inherits BindableBase

    Private _Ordem As Integer
    Public Property Ordem As Integer
        Get
            Return _Ordem
        End Get
        Set(value As Integer)
            SetProperty(_Ordem, value)
        End Set
    End Property

    Private _Codigo_Operacao As String
    Public Property Codigo_Operacao As String
        Get
            Return _Codigo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Codigo_Operacao, value)
        End Set
    End Property

    Private _Estados As String
    Public Property Estados As String
        Get
            Return _Estados
        End Get
        Set(value As String)
            SetProperty(_Estados, value)
        End Set
    End Property

    Private _ICMS_Calcula_Norm As Decimal
    Public Property ICMS_Calcula_Norm As Decimal
        Get
            Return _ICMS_Calcula_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Calcula_Norm, value)
        End Set
    End Property

    Private _ICMS_Percentual_Norm As Decimal
    Public Property ICMS_Percentual_Norm As Decimal
        Get
            Return _ICMS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Percentual_Norm, value)
        End Set
    End Property

    Private _IPI_Calcula As Decimal
    Public Property IPI_Calcula As Decimal
        Get
            Return _IPI_Calcula
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Calcula, value)
        End Set
    End Property

    Private _IPI_Percentual As Decimal
    Public Property IPI_Percentual As Decimal
        Get
            Return _IPI_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Percentual, value)
        End Set
    End Property

    Private _Ordem_Classe_Imposto As Integer
    Public Property Ordem_Classe_Imposto As Integer
        Get
            Return _Ordem_Classe_Imposto
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Classe_Imposto, value)
        End Set
    End Property

    Private _Tipo_Operacao As String
    Public Property Tipo_Operacao As String
        Get
            Return _Tipo_Operacao
        End Get
        Set(value As String)
            SetProperty(_Tipo_Operacao, value)
        End Set
    End Property

    Private _Ordem_Operacao As Integer
    Public Property Ordem_Operacao As Integer
        Get
            Return _Ordem_Operacao
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_Operacao, value)
        End Set
    End Property

    Private _Ordem_CFOP_Prod_NF As Integer
    Public Property Ordem_CFOP_Prod_NF As Integer
        Get
            Return _Ordem_CFOP_Prod_NF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Prod_NF, value)
        End Set
    End Property

    Private _Ordem_CFOP_Prod_CF As Integer
    Public Property Ordem_CFOP_Prod_CF As Integer
        Get
            Return _Ordem_CFOP_Prod_CF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Prod_CF, value)
        End Set
    End Property

    Private _Ordem_CFOP_Serv_NF As Integer
    Public Property Ordem_CFOP_Serv_NF As Integer
        Get
            Return _Ordem_CFOP_Serv_NF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Serv_NF, value)
        End Set
    End Property

    Private _Ordem_CFOP_Serv_CF As Integer
    Public Property Ordem_CFOP_Serv_CF As Integer
        Get
            Return _Ordem_CFOP_Serv_CF
        End Get
        Set(value As Integer)
            SetProperty(_Ordem_CFOP_Serv_CF, value)
        End Set
    End Property

    Private _Usar_CSOSN As Boolean
    Public Property Usar_CSOSN As Boolean
        Get
            Return _Usar_CSOSN
        End Get
        Set(value As Boolean)
            SetProperty(_Usar_CSOSN, value)
        End Set
    End Property

    Private _Impostos_Simples_Nacional As Boolean
    Public Property Impostos_Simples_Nacional As Boolean
        Get
            Return _Impostos_Simples_Nacional
        End Get
        Set(value As Boolean)
            SetProperty(_Impostos_Simples_Nacional, value)
        End Set
    End Property

    Private _ICMS_CST_CSOSN As String
    Public Property ICMS_CST_CSOSN As String
        Get
            Return _ICMS_CST_CSOSN
        End Get
        Set(value As String)
            SetProperty(_ICMS_CST_CSOSN, value)
        End Set
    End Property

    Private _Cod_Situacao_Carga_Media_ICMS As Integer
    Public Property Cod_Situacao_Carga_Media_ICMS As Integer
        Get
            Return _Cod_Situacao_Carga_Media_ICMS
        End Get
        Set(value As Integer)
            SetProperty(_Cod_Situacao_Carga_Media_ICMS, value)
        End Set
    End Property

    Private _ICMS_Norm_Modalidade_BC As Integer
    Public Property ICMS_Norm_Modalidade_BC As Integer
        Get
            Return _ICMS_Norm_Modalidade_BC
        End Get
        Set(value As Integer)
            SetProperty(_ICMS_Norm_Modalidade_BC, value)
        End Set
    End Property

    Private _ICMS_Norm_Percentual_MVA As Decimal
    Public Property ICMS_Norm_Percentual_MVA As Decimal
        Get
            Return _ICMS_Norm_Percentual_MVA
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Norm_Percentual_MVA, value)
        End Set
    End Property

    Private _ICMS_Norm_Percentual_Base_Reduzida As Decimal
    Public Property ICMS_Norm_Percentual_Base_Reduzida As Decimal
        Get
            Return _ICMS_Norm_Percentual_Base_Reduzida
        End Get
        Set(value As Decimal)
            If SetProperty(_ICMS_Norm_Percentual_Base_Reduzida, value) Then Envia_Propriedade_Alterada("ICMS_Norm_Percentual_Base_Reduzida_Para")
        End Set
    End Property

    ''' <summary>The same reduction told as the part of the value the base keeps ("Base Reduzida para"): 100 less it, 0 with none.</summary>
    <NotMapped>
    Public Property ICMS_Norm_Percentual_Base_Reduzida_Para As Decimal
        Get
            Return If(_ICMS_Norm_Percentual_Base_Reduzida = 0, 0D, 100D - _ICMS_Norm_Percentual_Base_Reduzida)
        End Get
        Set(value As Decimal)
            ICMS_Norm_Percentual_Base_Reduzida = If(value = 0, 0D, 100D - value)
        End Set
    End Property

    Private _ICMS_Norm_Percentual_Diferido As Decimal
    Public Property ICMS_Norm_Percentual_Diferido As Decimal
        Get
            Return _ICMS_Norm_Percentual_Diferido
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Norm_Percentual_Diferido, value)
        End Set
    End Property

    Private _ICMS_Norm_Omitir_Opcionais_51 As Boolean
    Public Property ICMS_Norm_Omitir_Opcionais_51 As Boolean
        Get
            Return _ICMS_Norm_Omitir_Opcionais_51
        End Get
        Set(value As Boolean)
            SetProperty(_ICMS_Norm_Omitir_Opcionais_51, value)
        End Set
    End Property

    Private _ICMS_Norm_Motivo_Desoneracao As String
    Public Property ICMS_Norm_Motivo_Desoneracao As String
        Get
            Return _ICMS_Norm_Motivo_Desoneracao
        End Get
        Set(value As String)
            SetProperty(_ICMS_Norm_Motivo_Desoneracao, value)
        End Set
    End Property

    Private _ICMS_Norm_Percentual_Desoneracao As Decimal
    Public Property ICMS_Norm_Percentual_Desoneracao As Decimal
        Get
            Return _ICMS_Norm_Percentual_Desoneracao
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Norm_Percentual_Desoneracao, value)
        End Set
    End Property

    Private _ICMS_Calcula_Subst As Boolean
    Public Property ICMS_Calcula_Subst As Boolean
        Get
            Return _ICMS_Calcula_Subst
        End Get
        Set(value As Boolean)
            SetProperty(_ICMS_Calcula_Subst, value)
        End Set
    End Property

    Private _ICMS_Subst_Modalidade_BC As Integer
    Public Property ICMS_Subst_Modalidade_BC As Integer
        Get
            Return _ICMS_Subst_Modalidade_BC
        End Get
        Set(value As Integer)
            SetProperty(_ICMS_Subst_Modalidade_BC, value)
        End Set
    End Property

    Private _ICMS_Subst_Percentual_MVA As Decimal
    Public Property ICMS_Subst_Percentual_MVA As Decimal
        Get
            Return _ICMS_Subst_Percentual_MVA
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Subst_Percentual_MVA, value)
        End Set
    End Property

    Private _ICMS_Subst_Percentual_ICMS As Decimal
    Public Property ICMS_Subst_Percentual_ICMS As Decimal
        Get
            Return _ICMS_Subst_Percentual_ICMS
        End Get
        Set(value As Decimal)
            SetProperty(_ICMS_Subst_Percentual_ICMS, value)
        End Set
    End Property

    Private _IPI_CST As String
    Public Property IPI_CST As String
        Get
            Return _IPI_CST
        End Get
        Set(value As String)
            SetProperty(_IPI_CST, value)
        End Set
    End Property

    Private _IPI_CST_Servico As String
    Public Property IPI_CST_Servico As String
        Get
            Return _IPI_CST_Servico
        End Get
        Set(value As String)
            SetProperty(_IPI_CST_Servico, value)
        End Set
    End Property

    Private _IPI_Percentual_Servico As Decimal
    Public Property IPI_Percentual_Servico As Decimal
        Get
            Return _IPI_Percentual_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_IPI_Percentual_Servico, value)
        End Set
    End Property

    Private _PIS_COFINS_CST As String
    Public Property PIS_COFINS_CST As String
        Get
            Return _PIS_COFINS_CST
        End Get
        Set(value As String)
            SetProperty(_PIS_COFINS_CST, value)
        End Set
    End Property

    Private _PIS_COFINS_CST_Servico As String
    Public Property PIS_COFINS_CST_Servico As String
        Get
            Return _PIS_COFINS_CST_Servico
        End Get
        Set(value As String)
            SetProperty(_PIS_COFINS_CST_Servico, value)
        End Set
    End Property

    Private _PIS_Percentual_Norm As Decimal
    Public Property PIS_Percentual_Norm As Decimal
        Get
            Return _PIS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Percentual_Norm, value)
        End Set
    End Property

    Private _COFINS_Percentual_Norm As Decimal
    Public Property COFINS_Percentual_Norm As Decimal
        Get
            Return _COFINS_Percentual_Norm
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Percentual_Norm, value)
        End Set
    End Property

    Private _PIS_Percentual_Norm_Servico As Decimal
    Public Property PIS_Percentual_Norm_Servico As Decimal
        Get
            Return _PIS_Percentual_Norm_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_PIS_Percentual_Norm_Servico, value)
        End Set
    End Property

    Private _COFINS_Percentual_Norm_Servico As Decimal
    Public Property COFINS_Percentual_Norm_Servico As Decimal
        Get
            Return _COFINS_Percentual_Norm_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_COFINS_Percentual_Norm_Servico, value)
        End Set
    End Property

    Private _ISS_Percentual As Decimal
    Public Property ISS_Percentual As Decimal
        Get
            Return _ISS_Percentual
        End Get
        Set(value As Decimal)
            SetProperty(_ISS_Percentual, value)
        End Set
    End Property

    Private _ISS_Ind_Exigibilidade As String
    Public Property ISS_Ind_Exigibilidade As String
        Get
            Return _ISS_Ind_Exigibilidade
        End Get
        Set(value As String)
            SetProperty(_ISS_Ind_Exigibilidade, value)
        End Set
    End Property

    Private _ISS_Ind_Incentivo_Fiscal As String
    Public Property ISS_Ind_Incentivo_Fiscal As String
        Get
            Return _ISS_Ind_Incentivo_Fiscal
        End Get
        Set(value As String)
            SetProperty(_ISS_Ind_Incentivo_Fiscal, value)
        End Set
    End Property

    Private _Imp_Fiscal_Tipo_Produto As String
    Public Property Imp_Fiscal_Tipo_Produto As String
        Get
            Return _Imp_Fiscal_Tipo_Produto
        End Get
        Set(value As String)
            SetProperty(_Imp_Fiscal_Tipo_Produto, value)
        End Set
    End Property

    Private _Imp_Fiscal_Percentual_Produto As Decimal
    Public Property Imp_Fiscal_Percentual_Produto As Decimal
        Get
            Return _Imp_Fiscal_Percentual_Produto
        End Get
        Set(value As Decimal)
            SetProperty(_Imp_Fiscal_Percentual_Produto, value)
        End Set
    End Property

    Private _Imp_Fiscal_Tipo_Servico As String
    Public Property Imp_Fiscal_Tipo_Servico As String
        Get
            Return _Imp_Fiscal_Tipo_Servico
        End Get
        Set(value As String)
            SetProperty(_Imp_Fiscal_Tipo_Servico, value)
        End Set
    End Property

    Private _Imp_Fiscal_Percentual_Servico As Decimal
    Public Property Imp_Fiscal_Percentual_Servico As Decimal
        Get
            Return _Imp_Fiscal_Percentual_Servico
        End Get
        Set(value As Decimal)
            SetProperty(_Imp_Fiscal_Percentual_Servico, value)
        End Set
    End Property

    ''' <summary>The name of the operation, as the lists of a class's operations show it (not stored).</summary>
    Private _Nome As String
    <NotMapped>
    Public Property Nome As String
        Get
            Return _Nome
        End Get
        Set(value As String)
            SetProperty(_Nome, value)
        End Set
    End Property

End Class
