Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


''' <summary>
''' A plain UserControl, unlike the screens here built on JaltaRioTela_Acoplavel.
''' </summary>
Partial Public Class UC_Escritorio_Mensagem_Configuracao_Pastas
    Inherits UserControl
End Class
