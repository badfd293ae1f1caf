Imports System.Runtime.CompilerServices
Imports System.Windows.Input

''' <summary>
''' Whether a modifier key (Ctrl, Alt, Shift, Windows) is held.
''' </summary>
Public Module Teclado

    ''' <summary>
    ''' The modifier keys, valued as ModifierKeys. The Control key is named in several ways.
    ''' </summary>
    Public Enum Teclas_Sistema
        Nenhuma = ModifierKeys.None
        Alt = ModifierKeys.Alt
        Ctrl = ModifierKeys.Control
        Control = ModifierKeys.Control
        Controle = ModifierKeys.Control
        Tecla_CTRL = ModifierKeys.Control
        CTRLTECLA = ModifierKeys.Control
        Modificador = ModifierKeys.Control
        Key_Apple_Control_Command = ModifierKeys.Control
        KB = ModifierKeys.Control
        Shift = ModifierKeys.Shift
        Windows = ModifierKeys.Windows
    End Enum

    <Extension()>
    Public Function IsKeyDown(Dispositivo As KeyboardDevice, Tecla As Teclas_Sistema) As Boolean
        Dim Modificadores As ModifierKeys = If(Dispositivo Is Nothing, Keyboard.Modifiers, Dispositivo.Modifiers)
        Return (Modificadores And CType(Tecla, ModifierKeys)) = CType(Tecla, ModifierKeys) AndAlso Tecla <> Teclas_Sistema.Nenhuma
    End Function

    Public Function IsKeyDown(Tecla As Teclas_Sistema) As Boolean
        Return IsKeyDown(Keyboard.PrimaryDevice, Tecla)
    End Function

End Module
