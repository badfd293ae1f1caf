' Handles the screen's own events: it keeps the delete-photo button in step with the header image,
' starts a new record, opens the configuration screen only when the user is permitted, and writes
' log entries tied to the current record and branch.
Imports S9_Classes
Imports S9_Ambiente

Partial Public Class Tela_Cli_For
    Inherits System.Windows.Controls.UserControl
    Implements ITela_Edicao_Local

    Private Sub Foto_Cabecalho_ImagemChanged() Handles Foto_Cabecalho.ImagemChanged

        ' The delete button is enabled only while an image is present, so there is never a delete
        ' action with no photo.
        If Foto_Cabecalho.Imagem Is Nothing Then
            Botao_Apagar_Foto.IsEnabled = False
        Else
            Botao_Apagar_Foto.IsEnabled = True
        End If

    End Sub

    Private Sub B_Novo_Click()

        Novo(True)

    End Sub

    Private Sub Menu_Configurar_Tela_MouseDown()

        'Mostra a tela configurações.

        If _Permite_Abrir_Configuracao = False Then

            ' A user without permission sees a small modal naming their nickname, and the method
            ' returns before any configuration screen is built.
            Call S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", "O funcionário '" & Ambiente.Usuario_Atual.Instancia.Apelido & "' não tem permissão para abrir a tela de configurações.", , , , , S9_Funcoes.Tamanhos_Dialogo_Modal.Pequeno, , B_Novo)
            Exit Sub

        End If

        ' Each opening builds a new configuration screen bound to this screen and the controller's
        ' current configuration.
        _Tela_Configura = New Cli_For_Configuracoes(Me, _Controlador_Cli_For.Configuracao)

        ' Show the window
        Call S9_Funcoes.Modulo_Animacoes.Exibir_Tela(_Tela_Configura, Tela_Raiz, Tela_Em_Si)

    End Sub

    Public Sub Grava_Log(ByVal Descricao As String,
                         ByVal Tipo As S9_Utilitarios_Dados.Funcoes_Util_Dados.Tipo_Log)

        ' Every entry goes under the Clientes module at Importante level, carrying the current
        ' record's Ordem and Nome and the current branch's Ordem.
        Call S9_Utilitarios_Dados.Funcoes_Util_Dados.Gravar_Log(S9_Utilitarios_Dados.Funcoes_Util_Dados.Modulo_Log.Clientes,
                                                                Tela_Enum,
                                                                Tipo,
                                                                S9_Utilitarios_Dados.Funcoes_Util_Dados.Nivel_Log.Importante,
                                                                Descricao,
                                                                Controlador_Cli_For.Linha.Ordem,
                                                                0,
                                                                Controlador_Cli_For.Linha.Nome,
                                                                Ambiente.Filial_Atual.Instancia.Ordem,
                                                                0,
                                                                False)

    End Sub
End Class
