' Code-behind for the import tax user control, declaring no members of its own.
Imports S9_Funcoes_Genericas

Public Class UC_Movimento_Verificar_Impostos_XML_Imposto_Importacao

End Class
