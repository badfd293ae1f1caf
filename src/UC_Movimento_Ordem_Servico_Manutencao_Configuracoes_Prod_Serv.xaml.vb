' Holds only a reference to the parent configuration window and defines no behaviour of its own.
Imports S9_Classe_Dados
Imports S9_Classes.Classe_Saida_Tela_Ordem_Servico
Imports JaltaRioControls

Public Class UC_Movimento_Ordem_Servico_Manutencao_Configuracoes_Prod_Serv

#Region " Modo Puro "

    Public Property Tela_Pai As Tela_Movimento_Ordem_Servico_Manutencao_Configuracoes

#End Region

End Class
