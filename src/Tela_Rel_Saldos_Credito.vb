Imports S9_Classes
Imports S9_Excecao
Imports S9_Classe_Dados.Util.Log
Imports S9_Excecao.Excecoes.Validacao


Partial Public Class Tela_Rel_Saldos_Credito

#Region " Métodos das Telas "

#End Region

End Class
