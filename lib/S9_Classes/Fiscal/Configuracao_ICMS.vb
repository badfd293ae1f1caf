Imports S9_Ambiente.Enumerador

''' <summary>
''' How the ICMS tab shows one part (normal or by substitution) of a tax situation: its title, whether the tax is
''' shown and must be calculated, the base the situation forces (Nothing: the user chooses, Base_Calculo_Padrao_*
''' first), the reduced base, the deferral (51), the credit of the Simples Nacional and the tax relief.
''' </summary>
Public Class Configuracao_ICMS

    Public Property Titulo_ICMS As String = ""
    Public Property Exibe_ICMS As Boolean
    Public Property Obrigar_ICMS As Boolean
    Public Property Obrigar_Base_Calculo_Normal As Modalidade_ICMS_Normal?
    Public Property Base_Calculo_Padrao_Normal As Modalidade_ICMS_Normal = Modalidade_ICMS_Normal.Valores_Produtos
    Public Property Obrigar_Base_Calculo_Subst As Modalidade_ICMS_Subst?
    Public Property Base_Calculo_Padrao_Subst As Modalidade_ICMS_Subst = Modalidade_ICMS_Subst.MVA
    Public Property Exibir_Base_Calculo_Reduzida As Boolean
    Public Property Exibir_ICMS_Diferido As Boolean
    Public Property Obrigar_ICMS_Diferido As Boolean
    Public Property Fixar_Valor_ICMS_Diferido As Boolean
    Public Property Valor_Percentual_Diferido As Decimal
    Public Property Exibir_Omitir_Opcionais_51 As Boolean
    Public Property Exibir_Modalidade_Base_Calculo_Isento As Boolean
    Public Property Exibir_ICMS_Simples As Boolean
    Public Property Esconder_Desoneracao As Boolean

End Class
