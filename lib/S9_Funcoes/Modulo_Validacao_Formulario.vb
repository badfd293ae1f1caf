Imports System.Windows
Imports System.Windows.Controls
Imports JaltaRioControls

''' <summary>
''' Checks the fields of a form before it is used: the fields (JaltaRioTextBox, JaltaRioDatePicker) within a container.
''' </summary>
Public Module Modulo_Validacao_Formulario

    ''' <summary>
    ''' Each field within Container checks what it holds (a required value, its mask; a date field reads the date
    ''' typed) and shows its error. False when any field has an error; Msg_Erro is then the first one's.
    ''' </summary>
    Public Function Validar_Formulario(ByRef Msg_Erro As String, Container As DependencyObject) As Boolean
        Msg_Erro = ""
        For Each Campo In Campos(Container)
            If TypeOf Campo Is JaltaRioDatePicker Then DirectCast(Campo, JaltaRioDatePicker).Atualiza_Data()
            Dim Mensagem = Campo.Validar()
            If Mensagem = "" Then Mensagem = Campo.Mensagem_Erro
            If Msg_Erro = "" Then Msg_Erro = Mensagem
        Next
        Return Msg_Erro = ""
    End Function

    ''' <summary>The first field within Container that shows an error (as Validar_Formulario left them), or Nothing.</summary>
    Public Function Retornar_Proximo_Controle_Invalido(Container As DependencyObject) As Control
        Return Campos(Container).FirstOrDefault(Function(Campo) Campo.Mensagem_Erro <> "")
    End Function

    Private Function Campos(Container As DependencyObject) As List(Of JaltaRioTextBox)
        Dim Lista As New List(Of JaltaRioTextBox)
        If Container Is Nothing Then Return Lista
        For Each Filho In LogicalTreeHelper.GetChildren(Container).OfType(Of DependencyObject)()
            If TypeOf Filho Is JaltaRioTextBox Then Lista.Add(DirectCast(Filho, JaltaRioTextBox))
            Lista.AddRange(Campos(Filho))
        Next
        Return Lista
    End Function

End Module
