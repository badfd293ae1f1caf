' A WPF user control for customizing a branch: it edits a small logo image, a menu background
' image and the line color used in reports. Each button handler calls
' Tela_Pai.DChecker.Forcar_Carregar(True) first. When an image already exists, or when removing
' one, the handler opens a Dialogo and registers a Dialogo_Concluido handler; that handler runs
' later with the button text the user picked. The final step writes the new value to
' Tela_Pai.Controlador.Linha and records it through Tela_Pai.Grava_Log. Tela_Pai must be assigned
' before any handler runs, because every path dereferences it.
Imports System.Windows
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Utilitarios_Dados
Public Class UC_Parametros_Filial_Personalizar
    ''' <summary>
    ''' Holds the color picker currently shown. Each click on B_Selecionar_Cor replaces it with a
    ''' new instance.
    ''' </summary>
    Private _UC_Seleciona_Cor As UC_ColorPicker
    ''' <summary>
    ''' Owning screen that supplies the dialog hosts, the DChecker, the Controlador record and
    ''' logging.
    ''' </summary>
    Public Tela_Pai As Tela_Parametros_Filial

    ''' <summary>
    ''' Le_Foto_JPG returns the image text and reports problems through Msg, which is passed ByRef.
    ''' A non-empty Msg shows a warning dialog and ends the method. Nova_Foto only chooses the log
    ''' text: True when no image was loaded before, False when replacing one after the user
    ''' confirmed.
    ''' </summary>
    Private Sub Alteracao_Foto_Logotipo_Pequena_Concluida(ByVal Nova_Foto As Boolean)
        Dim Msg As String = ""
        Dim Logotipo_bytes As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(35, Msg, 107, 134)

        If Msg <> "" Then
            Dim tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Msg, Botao_Selecionado_Estilo:=B_Editar_Logo_Pequena, enUsarLimitador:=True, enEscurecer_Tela:=False)
            Exit Sub
        End If

        ' This runs before the empty check, so the DChecker reads the control even when no file
        ' was chosen.
        Tela_Pai.DChecker.Ler_Imagem(Logotipo_Pequena)
        B_Editar_Logo_Pequena.Focus()

        ' An empty result means no image was returned. The stored logo is kept and nothing is
        ' logged.
        If Logotipo_bytes = "" Then Exit Sub

        Tela_Pai.Controlador.Linha.Logotipo_Pequena = Logotipo_bytes

        If (Nova_Foto) Then
            Tela_Pai.Grava_Log("Gravou um logotipo. Tamanho: Logotipo Pequena", Tipo_Log.Alterou_gravou_cadastro)
        Else
            Tela_Pai.Grava_Log("Alterou um logotipo. Tamanho: : Logotipo Pequena", Tipo_Log.Alterou_gravou_cadastro)
        End If

    End Sub

    ''' <summary>
    ''' Follows the same sequence as the small logo, but passes its own numeric arguments to
    ''' Le_Foto_JPG and writes Imagem_Fundo_Menu.
    ''' </summary>
    Private Sub Alteracao_Foto_Fundo_Menu_Concluida(ByVal Nova_Foto As Boolean)
        Dim Msg As String = ""
        Dim Fundo_Menu_bytes As String = Funcoes.Arquivos_Fotos.Le_Foto_JPG(250, Msg, 800, 600)

        If Msg <> "" Then
            Dim tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", Msg, Botao_Selecionado_Estilo:=B_Editar_Fundo_Menu, enUsarLimitador:=True, enEscurecer_Tela:=False)
            Exit Sub
        End If

        Tela_Pai.DChecker.Ler_Imagem(Fundo_Menu)
        B_Editar_Fundo_Menu.Focus()

        If Fundo_Menu_bytes = "" Then Exit Sub

        Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu = Fundo_Menu_bytes

        If Nova_Foto Then
            Tela_Pai.Grava_Log("Gravou uma imagem de fundo de menu.", Tipo_Log.Alterou_gravou_cadastro)
        Else
            Tela_Pai.Grava_Log("Alterou uma imagem de fundo de menu.", Tipo_Log.Alterou_gravou_cadastro)
        End If

    End Sub

    ''' <summary>
    ''' Keeps the help popup so that a second click does not open another one while it is open. A
    ''' new popup is built only when none exists or the last one reports Fechado.
    ''' </summary>
    Private ddi As Ajuda_Logotipos_Filial
    Private Sub B_Ajuda_Logotipos_Filial_MouseDown(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Logotipos_Filial.MouseDown
        If ddi Is Nothing OrElse ddi.Situacao = JaltaRioPopup_Situacao.Fechado Then
            ddi = New Ajuda_Logotipos_Filial
            ddi.Mostrar(Me, B_Ajuda_Logotipos_Filial)
        End If
    End Sub

    Private Sub B_Selecionar_Cor_Click(sender As Object, e As RoutedEventArgs) Handles B_Selecionar_Cor.Click

        Tela_Pai.DChecker.Forcar_Carregar(True)

        _UC_Seleciona_Cor = New UC_ColorPicker

        ' The handlers are attached to the fresh picker instance created on this click.
        AddHandler _UC_Seleciona_Cor.Selecionou, AddressOf Uc_Seleciona_Cor_Selecionou
        AddHandler _UC_Seleciona_Cor.Cancelou, AddressOf Uc_Seleciona_Cor_Cancelou

        Exibir_Tela(_UC_Seleciona_Cor, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si)

    End Sub

    Private Sub Uc_Seleciona_Cor_Cancelou()
        Tela_Pai.UC_Relatorios.B_Selecionar_Cor.Focus()
    End Sub

    ''' <summary>
    ''' The picker's color string is stored unchanged in the record.
    ''' </summary>
    Private Sub Uc_Seleciona_Cor_Selecionou(ByVal Cor As String)
        Tela_Pai.Controlador.Linha.Cor_Linhas_Relatorios = Cor
        Tela_Pai.UC_Relatorios.B_Selecionar_Cor.Focus()
    End Sub

    Private Sub B_Editar_Fundo_Menu_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Fundo_Menu.Click

        Tela_Pai.DChecker.Forcar_Carregar(True)

        ' If an image is already shown, the user must confirm first, and the replacement is logged
        ' as an alteration. Otherwise the file is loaded at once and logged as new.
        If Not IsNothing(Me.Fundo_Menu.Imagem) Then
            Dim tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_si, "Alterar", "Deseja realmente alterar essa imagem de fundo de menu?", {"Sim", "Não"},
                                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Selecionado_Estilo:=Me.B_Editar_Logo_Pequena, enUsarLimitador:=True, enEscurecer_Tela:=False)
            AddHandler tela.Dialogo_Concluido, AddressOf tela_Dialogo_Concluido
        Else
            Alteracao_Foto_Fundo_Menu_Concluida(True)
        End If

    End Sub

    ''' <summary>
    ''' The image is loaded only when the answer is exactly "Sim". Any other button leaves
    ''' everything unchanged.
    ''' </summary>
    Private Sub tela_Dialogo_Concluido(Dados_Dialogo As Dialogo, eventos As Dialogo_Concluido_EventArgs)
        If Dados_Dialogo.Botao_Selecionado = "Sim" Then
            Me.Alteracao_Foto_Fundo_Menu_Concluida(False)
        End If
    End Sub

    Private Sub B_Editar_Logo_Pequena_Click(sender As Object, e As RoutedEventArgs) Handles B_Editar_Logo_Pequena.Click

        Tela_Pai.DChecker.Forcar_Carregar(True)

        ' Uses the same confirm-or-load branching as the menu background, but for the small logo.
        If Not IsNothing(Me.Logotipo_Pequena.Imagem) Then
            Dim tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_si, "Alterar", "Deseja realmente alterar essa logo?", {"Sim", "Não"},
                                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Selecionado_Estilo:=Me.B_Editar_Fundo_Menu, enUsarLimitador:=True, enEscurecer_Tela:=False)
            AddHandler tela.Dialogo_Concluido, AddressOf tela_Dialogo_Concluido2
        Else
            Alteracao_Foto_Logotipo_Pequena_Concluida(True)
        End If

    End Sub

    Private Sub tela_Dialogo_Concluido2(Dados_Dialogo As Dialogo, eventos As Dialogo_Concluido_EventArgs)
        If Dados_Dialogo.Botao_Selecionado = "Sim" Then
            Me.Alteracao_Foto_Logotipo_Pequena_Concluida(False)
        End If
    End Sub

    Private Sub B_Remover_Fundo_Menu_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Fundo_Menu.Click
        Me.B_Remover_Fundo_Menu.Focus()
        Tela_Pai.DChecker.Forcar_Carregar(True)
        ' The DChecker reads the image before the user answers, so it runs even if removal is
        ' declined.
        Tela_Pai.DChecker.Ler_Imagem(Fundo_Menu)

        Dim tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_si, "Remover", "Deseja realmente remover essa imagem de fundo de menu?", {"Sim", "Não"},
                                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Selecionado_Estilo:=Me.B_Remover_Fundo_Menu, enUsarLimitador:=True, enEscurecer_Tela:=False)
        tela.Name = "Apagar_Foto_Confirmacao"
        AddHandler tela.Dialogo_Concluido, AddressOf ApagarFoto_Concluido
    End Sub

    ''' <summary>
    ''' Only "Não" aborts. Any other selected text clears the image to an empty string and logs a
    ''' deletion.
    ''' </summary>
    Private Sub ApagarFoto_Concluido(Dialogo As Dialogo, args As Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        Tela_Pai.Controlador.Linha.Imagem_Fundo_Menu = String.Empty
        B_Editar_Fundo_Menu.Focus()

        Tela_Pai.Grava_Log("Removeu uma imagem de fundo de menu.", Tipo_Log.Apagou_registro)
    End Sub

    Private Sub B_Remover_Logo_Pequena_Click(sender As Object, e As RoutedEventArgs) Handles B_Remover_Logo_Pequena.Click
        ' The image is cleared only when the answer is not "Não". Focus then returns to the edit
        ' button, and the removal is logged as Apagou_registro.
        Me.B_Editar_Logo_Pequena.Focus()
        Tela_Pai.DChecker.Forcar_Carregar(True)
        Tela_Pai.DChecker.Ler_Imagem(Logotipo_Pequena)

        Dim tela As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_si, "Remover", "Deseja realmente remover essa logo?", {"Sim", "Não"},
                                    {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, Botao_Selecionado_Estilo:=Me.B_Remover_Logo_Pequena, enUsarLimitador:=True, enEscurecer_Tela:=False)
        tela.Name = "Apagar_Foto_Confirmacao"
        AddHandler tela.Dialogo_Concluido, AddressOf LogoPequena_ApagarFoto
    End Sub

    Private Sub LogoPequena_ApagarFoto(Dialogo As Dialogo, args As Dialogo_Concluido_EventArgs)
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub
        Tela_Pai.Controlador.Linha.Logotipo_Pequena = String.Empty
        B_Editar_Logo_Pequena.Focus()

        Tela_Pai.Grava_Log("Removeu um logotipo. Tamanho: Logotipo Pequena", Tipo_Log.Apagou_registro)
    End Sub
End Class
