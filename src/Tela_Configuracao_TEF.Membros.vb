Imports System.Windows
Imports S9_Classes

Partial Public Class Tela_Configuracao_TEF

    Private ReadOnly Property Form_Controler As New Controle_Tela

    ''' <summary>Reads the TEF settings (run off the screen's thread while the wait animation turns).</summary>
    Private Function CreateConfiguration() As Classe_Configuracoes_TEF
        Return New Classe_Configuracoes_TEF
    End Function

    ''' <summary>
    ''' The steps of the screen the form hands over: loading its settings the first time it is shown, and before a
    ''' save taking the field being typed in and making the values saved the ones the save button compares with.
    ''' </summary>
    Private Class Controle_Tela

        Private _Configurada As Boolean

        Public Function Configurar_Tela(Tela As Tela_Configuracao_TEF) As Task
            If Not _Configurada Then
                _Configurada = True
                Tela.Modelo_Tela_Loaded()
            End If
            Return Task.CompletedTask
        End Function

        Public Function Tratar_Comando_Botao(Tela As Tela_Configuracao_TEF) As Task
            Dim Campo = Tela.Caminho_Arquivo_TEF.GetBindingExpression(Controls.TextBox.TextProperty)
            If Campo IsNot Nothing Then Campo.UpdateSource()
            Tela._DirtyChecker.Start()
            Return Task.CompletedTask
        End Function

    End Class

End Class
