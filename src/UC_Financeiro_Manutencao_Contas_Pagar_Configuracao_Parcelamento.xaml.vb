' Partial class that declares no members or handlers of its own.
Imports S9_Ambiente
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports JaltaRioControls

Public Class UC_Financeiro_Manutencao_Contas_Pagar_Configuracao_Parcelamento

End Class
