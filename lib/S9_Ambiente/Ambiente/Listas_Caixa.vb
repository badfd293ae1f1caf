Partial Public Module Ambiente

    ''' <summary>What a cash-drawer money entry does (the combo of the money tab).</summary>
    Public ReadOnly Property Credito_Debitos As List(Of Item_Lista) =
        New List(Of Item_Lista) From {New Item_Lista(Enumerador.Financeiro.Credito_Debito.Credito, "Crédito"),
                                      New Item_Lista(Enumerador.Financeiro.Credito_Debito.Debito, "Débito")}

    ''' <summary>What a withdrawal from the money tab is for.</summary>
    Public ReadOnly Property Opcoes_Informacoes_Dinheiro_Vale_Debito As List(Of Item_Lista) =
        Item_Lista.Do_Enum(GetType(Enumerador.Financeiro.Opcoes_Informacoes_Dinheiro_Vale_Debito))

End Module
