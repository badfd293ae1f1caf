''' <summary>The banks whose slips are generated, valued by their code in the clearing system.</summary>
Public Enum Bancos
    Santander = 33
End Enum
