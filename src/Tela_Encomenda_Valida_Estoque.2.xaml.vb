Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Excecao.Excecoes.Validacao
Imports S9_Funcoes
Imports System.Windows

Partial Public Class Tela_Encomenda_Valida_Estoque
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel



End Class
