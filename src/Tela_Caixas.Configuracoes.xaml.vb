' Guards the settings button: a permission flag decides between a warning dialog and an animated
' opening of the settings screen.
#Region "Imports"

Imports S9_Funcoes.Dialogo

#End Region

Partial Public Class Tela_Caixas
    Implements ITela_Edicao_Local

    ''' <summary>Opens the register's settings (Tela_Caixas_Configuracoes) for an employee allowed to.</summary>
    Private Sub B_Configuracoes_Click() Handles B_Configuracoes.Click
        ' A false flag shows the current user's nickname in the warning and exits before any
        ' settings screen is created.
        If Not _Permite_Abrir_Configuracao Then
            Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & S9_Ambiente.Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", Foco_Acessibilidade:=B_Configuracoes)
            Exit Sub
        End If
        S9_Funcoes.Modulo_Animacoes.Exibir_Tela(New Tela_Caixas_Configuracoes(B_Configuracoes), Tela_Raiz, Tela_Em_Si, True, 200, 0)
    End Sub

End Class
