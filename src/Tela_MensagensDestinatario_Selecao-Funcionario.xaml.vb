Imports System.ComponentModel
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados


Partial Public Class UC_Manutencao_Mensagens_Selecao_Funcionario
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
End Class
