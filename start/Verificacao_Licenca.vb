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

    ''' <summary>Runs the checks in their order (Ordem_Verificacao_Licenca) with their screens; False: the program may not go on.</summary>
    Public Shared Function Verificar(Menu As JaltaRioMenu_Principal) As Boolean
        Dim Controlador As New Classe_Geral
        Controlador.Acha_Ordem1()
        Return Ordem_Verificacao_Licenca.Verificar(Controlador, Ambiente.Fiscal.Geral.Executando_Fiscal,
            Sub()
                Dim Tela_Serie As New Tela_Informar_Numero_Serie(Controlador)
                AddHandler Tela_Serie.Cancelou_Numero_Serie, Sub() Tela_Serie.Fechar()
                Tela_Serie.Configurar(Menu, Menu.Escritorio, "Número de Série", True)
                Menu.Desacoplar(Tela_Serie)
            End Sub,
            Sub()
                Dim Tela_Liberacao As New Tela_Informar_Codigo_Liberacao(Controlador)
                Tela_Liberacao.Owner = Window.GetWindow(Menu)
                Tela_Liberacao.ShowDialog()
            End Sub,
            Sub(Dias)
                Dim Aviso As New Aviso_Dias_Expirar_Corporate With {.Dias = Dias, .Owner = Window.GetWindow(Menu)}
                Aviso.ShowDialog()
            End Sub,
            Function() Classe_Liberacao_Sistema_Por_Filial.Validar_Liberacao_Por_Filial(Menu, Menu.Escritorio),
            New Classe_Usuarios_Ativos(Classe_Usuarios_Ativos.Tipos_Sistema.Shop9),
            Sub()
                Dim Tela_Usuarios As New Tela_Usuarios_Ativos
                Tela_Usuarios.Configurar(Menu, Menu.Escritorio, "Usuários Ativos", True)
                Menu.Desacoplar(Tela_Usuarios)
            End Sub)
    End Function

End Class
