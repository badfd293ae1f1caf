' Declares the code-behind class for this control, which adds no members here.
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Movimento_Ordem_Servico_Lancamento_Servicos_V2

End Class
