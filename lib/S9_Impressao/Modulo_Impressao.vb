Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports S9_Classes
Imports S9_Funcoes

''' <summary>
''' The print routine of the report screens whose controller (the screen's DataContext) reads and opens its report
''' (IRelatorio_Impressao): the wait shows over the screen (its Tela_Raiz and Tela_Em_Si) while the rows are read, the
''' report is delivered and the focus comes back to the control that had it; a failure is told in a dialog over the
''' screen once the wait is gone.
''' </summary>
Public Module Modulo_Impressao

    ''' <summary>The report is shown in the preview, from which it is printed or saved by a printer of files.</summary>
    Public Const Salvar_Relatorio As Relatorios.Enum_Tipo_Impressao = Relatorios.Enum_Tipo_Impressao.Tela

    Public Async Function Imprimir_Relatorio(Tela As FrameworkElement, Tipo As Relatorios.Enum_Tipo_Impressao) As Task
        Dim Controlador = DirectCast(Tela.DataContext, IRelatorio_Impressao)
        Dim Tela_Raiz = TryCast(Tela.FindName("Tela_Raiz"), UIElement), Tela_Em_Si = TryCast(Tela.FindName("Tela_Em_Si"), UIElement)
        Dim Foco = Keyboard.FocusedElement
        Dim Erro As String = ""
        Dim Espera As New Espera_Circular()
        Await Exibir_TelaAsync(Espera, Tela_Raiz, Tela_Em_Si)
        Try
            Await Controlador.Pesquisar()
            Relatorio.Retorno_Foco = Foco
            Controlador.Abrir_Relatorio(Tipo)
        Catch ex As Exception
            Erro = Monta_String_Excecoes(ex)
        End Try
        Await Ocultar_TelaAsync(Espera)

        If Erro <> "" Then Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Erro, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Media, Nothing, Foco)
    End Function

End Module
