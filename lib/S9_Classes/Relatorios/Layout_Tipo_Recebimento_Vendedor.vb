''' <summary>How the report of the sales by form of receipt by seller lays them out (the screen's layout box, in this order).</summary>
Public Enum Layout_Tipo_Recebimento_Vendedor
    Por_Vendedor
    Resumido
End Enum
