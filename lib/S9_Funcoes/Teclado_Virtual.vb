Imports System.Runtime.InteropServices

''' <summary>
''' The on-screen keyboard of Windows on touch computers (the touch keyboard, or the accessibility on-screen
''' keyboard): _Teclado_Aberto tells whether one is showing, Esconde_Teclado closes it, so a confirm on a touch
''' screen first gets the keyboard out of the way.
''' </summary>
Public Module Teclado_Virtual

    Private Const Classe_Teclado_Toque As String = "IPTip_Main_Window"
    Private Const Classe_Teclado_Acessibilidade As String = "OSKMainClass"
    Private Const GWL_STYLE As Integer = -16
    Private Const WS_DISABLED As Integer = &H8000000
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_CLOSE As Integer = &HF060

    <DllImport("user32.dll", CharSet:=CharSet.Unicode)>
    Private Function FindWindow(lpClassName As String, lpWindowName As String) As IntPtr
    End Function

    <DllImport("user32.dll")>
    Private Function IsWindowVisible(hWnd As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    <DllImport("user32.dll")>
    Private Function GetWindowLong(hWnd As IntPtr, nIndex As Integer) As Integer
    End Function

    <DllImport("user32.dll")>
    Private Function PostMessage(hWnd As IntPtr, Msg As Integer, wParam As IntPtr, lParam As IntPtr) As <MarshalAs(UnmanagedType.Bool)> Boolean
    End Function

    ''' <summary>Whether an on-screen keyboard is showing.</summary>
    Public ReadOnly Property _Teclado_Aberto As Boolean
        Get
            Return Janelas_Abertas().Any()
        End Get
    End Property

    ''' <summary>Closes the on-screen keyboards showing.</summary>
    Public Sub Esconde_Teclado()
        For Each Janela In Janelas_Abertas()
            PostMessage(Janela, WM_SYSCOMMAND, New IntPtr(SC_CLOSE), IntPtr.Zero)
        Next
    End Sub

    ''' <summary>The windows of the on-screen keyboards that are showing (the touch keyboard stays as a disabled window when hidden).</summary>
    Private Function Janelas_Abertas() As List(Of IntPtr)
        Dim Abertas As New List(Of IntPtr)
        If Environment.OSVersion.Platform <> PlatformID.Win32NT Then Return Abertas
        For Each Classe In {Classe_Teclado_Toque, Classe_Teclado_Acessibilidade}
            Dim Janela = FindWindow(Classe, Nothing)
            If Janela <> IntPtr.Zero AndAlso IsWindowVisible(Janela) AndAlso (GetWindowLong(Janela, GWL_STYLE) And WS_DISABLED) = 0 Then Abertas.Add(Janela)
        Next
        Return Abertas
    End Function

End Module
