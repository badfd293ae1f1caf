''' <summary>
''' State of the current row (Linha) of a data class.
''' </summary>
Public Enum Situacao_Linha
    ''' <summary>No current row.</summary>
    Sem_Linha
    ''' <summary>The screen only moves through rows already read.</summary>
    Navegacao
    ''' <summary>A row is being looked up (Acha1 running).</summary>
    Buscando_Linha
    ''' <summary>The row was read from the database and not changed since.</summary>
    Consultada
    ''' <summary>A new row (Nova_Linha) not yet in the database.</summary>
    Cadastrada_Incluida
    ''' <summary>A row read from the database is open for editing.</summary>
    Editando
    ''' <summary>The row was written to the database (Gravar_Linha).</summary>
    Alterada
    ''' <summary>The row is being deleted (Apagar_Linha running).</summary>
    Excluindo
    ''' <summary>The row came from the database (fiscal documents).</summary>
    Banco
    ''' <summary>The row was passed from another screen and is not in the database yet.</summary>
    Entre_Telas
    ''' <summary>The electronic invoice of the row was rejected.</summary>
    NFe_Rejeitada
    ''' <summary>The consumer invoice of the row was issued offline, in contingency.</summary>
    NFCe_Contingencia_Offline
End Enum
