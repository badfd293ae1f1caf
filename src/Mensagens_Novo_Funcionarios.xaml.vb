' Declares UC_Mensagens_Novo_Funcionarios as a plain UserControl subclass.
Imports System.Windows.Controls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


Public Class UC_Mensagens_Novo_Funcionarios
    Inherits UserControl
End Class
