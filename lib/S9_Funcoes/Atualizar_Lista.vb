''' <summary>The lists a tax-load association refers to (products, NCM codes or NBS codes).</summary>
Public Enum Atualizar_Lista
    Lista_Prod_Serv
    NCM
    NBS
End Enum
