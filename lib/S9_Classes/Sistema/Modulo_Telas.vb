''' <summary>
''' The screens a notice asks to open (Handles_Mensagens.solicita_interacao_tela). A module, so that a file that
''' imports the log's own Telas enum keeps reading that one.
''' </summary>
Public Module Modulo_Telas

    Public Enum Telas
        ESC_PEDIDOS
        ESC_CLIENTES
        FIN_CONTAS
        FIN_CHEQUES
        EST_CONTAGENS
        SIS_SOLICITACOES
    End Enum

End Module
