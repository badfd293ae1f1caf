Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


''' <summary>
''' Screen built on JaltaRioTela_Acoplavel rather than a plain UserControl.
''' </summary>
Public Class Tela_Mensagens_Novo
    Inherits JaltaRioTela_Acoplavel
End Class
