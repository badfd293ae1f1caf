Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classes
Imports S9_Telas

''' <summary>
''' The licence and release checks of the program, in force and in their order, before the main menu is used:
''' serial number, release code, expiry warning, per-branch release, active users. A check that is not met closes
''' the program.
''' </summary>
Public Class Verificacao_Licenca

    ''' <summary>Days before the Corporate licence expires from which the warning is shown.</summary>
    Private Const Dias_Aviso_Expirar As Integer = 15

    ''' <summary>Runs the checks; False: the program may not go on.</summary>
    Public Shared Function Verificar(Menu As JaltaRioMenu_Principal) As Boolean
        Dim Fiscal = Ambiente.Fiscal.Geral.Executando_Fiscal
        Dim Controlador As New Classe_Geral
        Controlador.Acha_Ordem1()

        ' 1. Serial number: the screen saves it (or cancels, and the program closes).
        If Not Controlador.Numero_Serie_Valido Then
            Dim Tela_Serie As New Tela_Informar_Numero_Serie(Controlador)
            AddHandler Tela_Serie.Cancelou_Numero_Serie, Sub() Tela_Serie.Fechar()
            Tela_Serie.Configurar(Menu, Menu.Escritorio, "Número de Série", True)
            Menu.Desacoplar(Tela_Serie)
            If Not Controlador.Numero_Serie_Valido Then Return False
        End If

        ' 2. Release code of the serial number.
        If Not Controlador.Codigo_Liberacao_Valido(Fiscal) Then
            Dim Tela_Liberacao As New Tela_Informar_Codigo_Liberacao(Controlador)
            Tela_Liberacao.Owner = Window.GetWindow(Menu)
            Tela_Liberacao.ShowDialog()
            If Not Controlador.Codigo_Liberacao_Valido(Fiscal) Then Return False
        End If

        ' The edition switches come from the licence data.
        Controlador.Aplicar_Edicao(Fiscal)

        ' 3. Expiry warning of the Corporate licence.
        Dim Dias = Controlador.Dias_Para_Expirar()
        If Ambiente.Seguranca.Habilita_Corporate AndAlso Dias.HasValue AndAlso Dias.Value <= Dias_Aviso_Expirar Then
            Dim Aviso As New Aviso_Dias_Expirar_Corporate With {.Dias = Dias.Value, .Owner = Window.GetWindow(Menu)}
            Aviso.ShowDialog()
        End If

        ' 4. Per-branch release: a branch without a valid release opens its release screen; not released, the program closes.
        If Not Classe_Liberacao_Sistema_Por_Filial.Validar_Liberacao_Por_Filial(Menu, Menu.Escritorio) Then Return False

        ' 5. Active users: with the licence's users all connected elsewhere, the list of them is shown (where they can
        ' be disconnected); still full after it, the program closes. Then this computer's session is written.
        Dim Usuarios As New Classe_Usuarios_Ativos(Classe_Usuarios_Ativos.Tipos_Sistema.Shop9)
        If Controlador.Linha.Usuarios > 0 AndAlso Usuarios.Qtde_Outros_Usuarios() >= Controlador.Linha.Usuarios Then
            Dim Tela_Usuarios As New Tela_Usuarios_Ativos
            Tela_Usuarios.Configurar(Menu, Menu.Escritorio, "Usuários Ativos", True)
            Menu.Desacoplar(Tela_Usuarios)
            If Usuarios.Qtde_Outros_Usuarios() >= Controlador.Linha.Usuarios Then Return False
        End If
        Usuarios.Registrar_Sessao()

        Return True
    End Function

End Class
