''' <summary>The codes of the messages of the offline database's sync.</summary>
Public Enum E_CodMensagem_Sincronizar
    ''' <summary>The sales of the offline database were not sent to the main one.</summary>
    Base_Offline_Nao_Sincronizada
    ''' <summary>The people's security mode changed in the main database: the user logged in must log in again.</summary>
    Modo_Seguranca_Pessoas_Alterado
End Enum
