' Imprimir awaits Impressao_Boleto when the controller's Emissao_Boleto flag is True and
' Impressao_Carne otherwise, so only one print routine runs per call.
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao
Imports S9_Excecao.Excecoes.Validacao

Partial Public Class Tela_Emissao_Boletos_Carnes

    Private Async Function Imprimir() As Task
        If Me._Controlador.Emissao_Boleto Then
            Await Me.Impressao_Boleto()
        Else
            Await Me.Impressao_Carne()
        End If
    End Function

End Class
