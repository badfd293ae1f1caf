' Code-behind for another Financeiro configuration panel, whose variable, event and function
' regions hold no members.
Imports S9_Ambiente.Ambiente
Imports S9_Classe_Dados
Imports S9_Funcoes.Recurso
Imports S9_Utilitarios_Dados.Formatacao_Dados
Imports S9_Nucleo.Ferramentas
Imports S9_Ambiente.Inclusoes

Public Class UC_Financeiro_Configuracao_Desconto_Faturas_Cheques_Parcelamento

#Region "Variaveis"
#End Region

#Region "Eventos"
#End Region

#Region "Funções"
#End Region

End Class
