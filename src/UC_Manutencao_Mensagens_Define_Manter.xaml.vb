' A docked WPF panel in which the user picks which messages of one folder to keep: the newest N,
' the last N days, or a date range. It shows live how many would be deleted. Any change to those
' controls raises PropertyChanged, so the bound Contagem_Excluidas property re-reads the options
' and recounts through Calcula_Contagem_Excluidas. On confirm, the same options go to the shared
' Classe_Mensagens controller, which validates them and deletes the messages; then the parent
' screen's Remove_Define_Manutencao is called. The folder, employee and total are fixed by the
' constructor and read by both the count and the deletion.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports JaltaRioControls
Imports JaltaRio_Classe_Dados
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes

Public Class UC_Manutencao_Mensagens_Define_Manter
    Inherits JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged

    ''' <summary>
    ''' Parent screen, called back when leaving the panel, whether by going back or after a
    ''' deletion.
    ''' </summary>
    Private _Tela_Pai As Tela_Manutencao_Mensagens
    Private _Pasta_Selecionada As String
    Private _Ordem_Funcionario As Integer
    Private _Controlador_Mensagens As S9_Classes.Classe_Mensagens
    ''' <summary>
    ''' Folder size supplied by the caller, used only in the text shown; the count is not checked
    ''' against it.
    ''' </summary>
    Private _Total As Integer

#Region " Binding "

    ''' <summary>
    ''' Every read builds the options the same way the confirm handler does and runs a fresh
    ''' database count, so each notification costs one query.
    ''' </summary>
    Public ReadOnly Property Contagem_Excluidas As String
        Get
            Dim Manter_Quantidade As Integer = 0

            ' The number is converted only inside the If, after IsNumeric passes; an unticked box,
            ' empty text or non-numeric text leaves 0, which means no limit by quantity.
            If CheckBox_Quantidade.IsChecked = True And TextBox_Quantidade.Text <> "" And IsNumeric(TextBox_Quantidade.Text) Then
                Manter_Quantidade = TextBox_Quantidade.Text
            End If

            Dim Manter_Dias As Integer = 0

            If CheckBox_Dias.IsChecked = True And TextBox_Dias.Text <> "" And IsNumeric(TextBox_Dias.Text) Then
                Manter_Dias = TextBox_Dias.Text
            End If

            Dim Manter_Periodo_Inicial As Date? = Nothing
            Dim Manter_Periodo_Final As Date? = Nothing

            If CheckBox_Periodo.IsChecked = True Then
                Manter_Periodo_Inicial = IdealSoftDatePicker_Inicial.Data_Selecionada
                Manter_Periodo_Final = IdealSoftDatePicker_Final.Data_Selecionada
            End If

            Dim _Contagem_Excluidas = Calcula_Contagem_Excluidas(_Ordem_Funcionario, _Pasta_Selecionada, Manter_Quantidade, Manter_Dias, Manter_Periodo_Inicial, Manter_Periodo_Final)

            ' Only counts above 1 take the plural wording, so 0 and 1 both read "Será excluída ...
            ' mensagem".
            If _Contagem_Excluidas > 1 Then
                Return "Serão excluídas " & _Contagem_Excluidas & " mensagens, de um total de " & _Total & "."
            Else
                Return "Será excluída " & _Contagem_Excluidas & " mensagem, de um total de " & _Total & "."
            End If

        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

#End Region

    Sub New(Tela_Pai As Tela_Manutencao_Mensagens, Controlador_Mensagens As S9_Classes.Classe_Mensagens, Pasta_Selecionada As String, Total As Integer, Ordem_Funcionario As Integer)

        InitializeComponent()

        _Tela_Pai = Tela_Pai
        _Controlador_Mensagens = Controlador_Mensagens
        _Pasta_Selecionada = Pasta_Selecionada
        _Ordem_Funcionario = Ordem_Funcionario
        _Total = Total

        ' Raised after the fields are set, so the first count uses this folder and employee.
        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Contagem_Excluidas"))

    End Sub

    Private Sub Button_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Voltar.Click

        _Tela_Pai.Remove_Define_Manutencao()

    End Sub

    ''' <summary>Deletes the messages of the folder that the options marked do not keep (the count shown), then goes back.</summary>
    Private Async Sub Button_Continuar_Click(sender As Object, e As RoutedEventArgs) Handles Button_Continuar.Click

        Dim Manter_Quantidade As Integer = 0

        If CheckBox_Quantidade.IsChecked = True And TextBox_Quantidade.Text <> "" And IsNumeric(TextBox_Quantidade.Text) Then
            Manter_Quantidade = TextBox_Quantidade.Text
        End If

        Dim Manter_Dias As Integer = 0

        If CheckBox_Dias.IsChecked = True And TextBox_Dias.Text <> "" And IsNumeric(TextBox_Dias.Text) Then
            Manter_Dias = TextBox_Dias.Text
        End If

        Dim Manter_Periodo_Inicial As Date? = Nothing
        Dim Manter_Periodo_Final As Date? = Nothing

        If CheckBox_Periodo.IsChecked = True Then
            Manter_Periodo_Inicial = IdealSoftDatePicker_Inicial.Data_Selecionada
            Manter_Periodo_Final = IdealSoftDatePicker_Final.Data_Selecionada
        End If

        ' A box ticked keeps by its value, which the rule (Valida_Campos_Gerenciador) checks; none ticked keeps nothing.
        With _Controlador_Mensagens
            .Selecionado_Lista_Pastas = New Classe_Mensagens.Pasta_Gerenciador With {.Pasta = _Pasta_Selecionada}
            .Check_Quantidade = CheckBox_Quantidade.IsChecked = True
            .Quantidade_Mensagens_Manter = Manter_Quantidade
            .Check_Dias = CheckBox_Dias.IsChecked = True
            .Quantidade_Dias_Manter = Manter_Dias
            .Check_Periodo = CheckBox_Periodo.IsChecked = True
            .Check_Tudo = Not (.Check_Quantidade OrElse .Check_Dias OrElse .Check_Periodo)
            .Data_Inicio_Manter = Manter_Periodo_Inicial
            .Data_Fim_Manter = Manter_Periodo_Final
        End With

        Try
            _Controlador_Mensagens.Valida_Campos_Gerenciador()
            ' Disabled before the await so a second click cannot start another deletion; the catch
            ' enables it again when validation or deletion fails.
            Button_Continuar.IsEnabled = False
            Await _Controlador_Mensagens.Apagar_Mensagens(_Ordem_Funcionario, _Pasta_Selecionada)
        Catch ex As Exception
            Button_Continuar.IsEnabled = True
            S9_Funcoes.Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", ex.Message)
            Exit Sub
        End Try

        ' The parent reads the folders again, with what is left.
        _Tela_Pai.Remove_Define_Manutencao()

    End Sub

    ''' <summary>
    ''' Applies the same keep rules as the deletion, each one narrowing the set of messages that
    ''' would be deleted. Nothing is read until Count runs the composed query.
    ''' </summary>
    Function Calcula_Contagem_Excluidas(Ordem_Funcionario As Integer, Pasta As String, Optional Manter_Quantidade As Integer = 0, Optional Manter_Dias As Integer = 0, Optional Manter_Periodo_Inicial As Date? = Nothing, Optional Manter_Periodo_Final As Date? = Nothing) As Integer

        Dim contexto = S9DbContext.Conectar(Ambiente.Banco_Dados.Conexao_Shop9, Ambiente.Banco_Dados.Caminho_ArqID)

        ' The employee's messages in the folder, newest first.
        Dim Query As IQueryable(Of View_Mensagens) = contexto.Set(Of View_Mensagens)().Where(Function(M) M.View_Mensagens_Funcionarios.Any(Function(C) C.Ordem_Funcionario = Ordem_Funcionario AndAlso C.Pasta = Pasta)).OrderByDescending(Function(M) M.Data_Envio)

        If Manter_Quantidade > 0 Then
            ' Skipping the newest N leaves what is outside the kept quantity; with 5, the five
            ' most recent are not counted.
            Query = Query.Skip(Manter_Quantidade)
        End If

        If Manter_Dias > 0 Then
            ' The last days count today in, as the maintenance rule keeps them.
            Dim data_hoje_sem_dias = _Controlador_Mensagens.MSSQL_GetDate.Date.AddDays(1 - Manter_Dias)

            Query = Query.Where(Function(Mensagem) Not (Mensagem.Data_Envio >= data_hoje_sem_dias))
        End If

        ' A range is applied only when both dates are set; with one missing, no period filter
        ' narrows the count.
        If Manter_Periodo_Final.HasValue And Manter_Periodo_Inicial.HasValue Then
            ' The day after the final date, at midnight, is the exclusive bound, so all of the
            ' final day is kept. For example, a final date of the 20th gives a bound of the 21st
            ' at 00:00. The initial date is compared as it stands.
            Dim Dia_Seguinte_Final = Manter_Periodo_Final.Value.Date.AddDays(1)
            Query = Query.Where(Function(Mensagem) Not (Mensagem.Data_Envio >= Manter_Periodo_Inicial And Mensagem.Data_Envio < Dia_Seguinte_Final))
        End If

        Dim Desbloqueado = Query

        Return Desbloqueado.Count
    End Function

    ''' <summary>
    ''' Covers every control that feeds the count, including each checkbox both ticking and
    ''' unticking, so the shown text never lags behind the options.
    ''' </summary>
    Private Sub Contagem_Excluidas_Changed() Handles CheckBox_Dias.Checked,
                                                     CheckBox_Dias.Unchecked,
                                                     CheckBox_Periodo.Checked,
                                                     CheckBox_Periodo.Unchecked,
                                                     TextBox_Dias.TextChanged,
                                                     TextBox_Quantidade.TextChanged,
                                                     CheckBox_Quantidade.Unchecked,
                                                     CheckBox_Quantidade.Checked,
                                                     IdealSoftDatePicker_Inicial.Data_Selecionada_Changed,
                                                     IdealSoftDatePicker_Final.Data_Selecionada_Changed

        RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs("Contagem_Excluidas"))

    End Sub

End Class
