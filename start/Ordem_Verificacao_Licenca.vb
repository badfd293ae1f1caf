Imports S9_Ambiente
Imports S9_Classes

''' <summary>
''' The order of the program's licence and release checks (Verificacao_Licenca), apart from the screens each check
''' opens, which the start hands in.
''' </summary>
Public Class Ordem_Verificacao_Licenca

    ''' <summary>Days before the Corporate licence expires from which the warning is shown.</summary>
    Private Const Dias_Aviso_Expirar As Integer = 15

    ''' <summary>
    ''' The checks in their order over the licence data of Controlador, each opening its screen when not met: the serial
    ''' number's (Informar_Serie), the release code's (Informar_Liberacao), the expiry warning (Avisar_Expirar, with the
    ''' days left), the per-branch release (Liberar_Filiais: whether every branch is released) and the active users of
    ''' the program's sessions (Usuarios, shown by Usuarios_Ativos). False: the program may not go on.
    ''' </summary>
    Public Shared Function Verificar(Controlador As Classe_Geral, Fiscal As Boolean, Informar_Serie As Action, Informar_Liberacao As Action,
                                     Avisar_Expirar As Action(Of Integer), Liberar_Filiais As Func(Of Boolean), Usuarios As Classe_Usuarios_Ativos,
                                     Usuarios_Ativos As Action) As Boolean
        ' 1. Serial number: the screen saves it (or cancels, and the program closes).
        If Not Controlador.Numero_Serie_Valido Then
            Informar_Serie()
            If Not Controlador.Numero_Serie_Valido Then Return False
        End If

        ' 2. Release code of the serial number.
        If Not Controlador.Codigo_Liberacao_Valido(Fiscal) Then
            Informar_Liberacao()
            If Not Controlador.Codigo_Liberacao_Valido(Fiscal) Then Return False
        End If

        ' The edition switches come from the licence data.
        Controlador.Aplicar_Edicao(Fiscal)

        ' 3. Expiry warning of the Corporate licence.
        Dim Dias = Controlador.Dias_Para_Expirar()
        If Ambiente.Seguranca.Habilita_Corporate AndAlso Dias.HasValue AndAlso Dias.Value <= Dias_Aviso_Expirar Then Avisar_Expirar(Dias.Value)

        ' 4. Per-branch release: a branch without a valid release opens its release screen; not released, the program closes.
        If Not Liberar_Filiais() Then Return False

        ' 5. Active users; then this computer's session is written.
        If Not Verificar_Usuarios(Controlador, Fiscal, Usuarios, Usuarios_Ativos) Then Return False
        Usuarios.Registrar_Sessao()

        Return True
    End Function

    ''' <summary>
    ''' The seat check: the users the licence data allow (none without a confirmed licence: the check does not pass);
    ''' with them all connected elsewhere, the list of them is shown (Usuarios_Ativos, where they can be disconnected),
    ''' and still full after it, the check does not pass.
    ''' </summary>
    Public Shared Function Verificar_Usuarios(Controlador As Classe_Geral, Fiscal As Boolean, Usuarios As Classe_Usuarios_Ativos, Usuarios_Ativos As Action) As Boolean
        Dim Licenciados = Controlador.Usuarios_Licenciados(Fiscal)
        If Licenciados <= 0 Then Return False
        If Usuarios.Qtde_Outros_Usuarios() >= Licenciados Then
            Usuarios_Ativos()
            If Usuarios.Qtde_Outros_Usuarios() >= Licenciados Then Return False
        End If
        Return True
    End Function

End Class
