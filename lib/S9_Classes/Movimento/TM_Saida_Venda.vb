''' <summary>
''' The kind of exit movement the movement searches (DAO_Movimentos) read: the sale (Enumerador.Operacao_Saida.Venda).
''' </summary>
Public Enum TM_Saida_Venda
    TM_Saida_Venda = S9_Ambiente.Enumerador.Operacao_Saida.Venda
End Enum
