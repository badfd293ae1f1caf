''' <summary>The date a search period applies to: none, the issue date or the due date.</summary>
Public Enum Tipo_Opcao_Data
    Nada
    Emissao
    Vencimento
End Enum
