' Screen that builds a multi-branch sales report: the user picks up to nine branches and a date
' range, and the print button runs the search and opens the report. Controlador is both the data
' context and the owner of the branch list, and the screen only calls its add, remove and search
' methods. Branches are added through a search window whose selection comes back to Buscou_Filial.
' Removals go through a confirmation dialog whose completion event carries the selected rows.
' Printing shows a wait screen first, which is hidden either by the error path or by the handler
' of Controlador's Terminou_Busca event after the report opens.
Imports System.Windows
Imports System.Windows.Input
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports S9_Classes
Imports S9_Excecao
Imports S9_Funcoes
Imports JaltaRio_Funcoes.Ex_Enumeradores
Imports JaltaRioControls
Imports S9_Utilitarios_Dados

Public Class Tela_Rel_Vendas_Varias_Filiais : Inherits JaltaRioControls.JaltaRioTela_Acoplavel

    ''' <summary>
    ''' Declared WithEvents so that its Terminou_Busca event reaches Controlador_Pesquisa_Concluida,
    ''' which opens the report.
    ''' </summary>
    Public WithEvents Controlador As Classe_Vendas_Varias_Filiais_Relatorio = New Classe_Vendas_Varias_Filiais_Relatorio

    ''' <summary>
    ''' Kept as a WithEvents field so the Dialogo_Concluido event of the confirmation dialog is
    ''' routed to _Dlg_Apagar_Permitidas_Dialogo_Concluido.
    ''' </summary>
    Private WithEvents _Dlg_Apagar_Filiais As Dialogo

    Private Tempo As Decimal = 100

    ''' <summary>
    ''' Shared by btnImprimir_Click, which shows it, and Controlador_Pesquisa_Concluida, which hides
    ''' it once the search succeeds.
    ''' </summary>
    Private _Tela_Espera As New Espera_Circular

    Private Sub Tela_Rel_Vendas_Varias_Filiais_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        Dtp_Inicial.Focus()

    End Sub

    ''' <summary>
    ''' The fields and bindings on the screen read from Controlador because it is set as the
    ''' DataContext after InitializeComponent.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Me.DataContext = Controlador
    End Sub

    Private Sub B_Adicionar_Filial_Click(sender As Object, e As RoutedEventArgs) Handles B_Adicionar_Filial.Click

        'Se chegou na quantidade máxima não dá pra adicionar nada:
        If Controlador.Lista_Filiais.Count = 9 Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                            "Atenção", "É possível adicionar apenas 9 filiais.", Nothing, Nothing, False, "",
                            Tamanhos_Dialogo_Modal.Pequeno, Nothing, B_Adicionar_Filial, Nothing, "", TextAlignment.Center)

        Else

            ' The filter keeps only branches with Codigo greater than zero, so entries with code
            ' zero or negative are never offered.
            Dim _tela_Busca As New Tela_Busca_Basicos(Of Filiais, Filiais)(Tela_Raiz, Tela_Em_Si, "Filiais - Busca", B_Adicionar_Filial,
                                                                            Nothing, "", Nothing, Function(F) F.Codigo > 0, Nothing,
                                                                            "", Nothing, Nothing, New Thickness, B_Adicionar_Filial)

            AddHandler _tela_Busca.Selecionou_Entidade, AddressOf Buscou_Filial

        End If

    End Sub

    Private Sub B_Apagar_Filiais_Click(sender As Object, e As RoutedEventArgs) Handles B_Apagar_Filiais.Click

        ' With no rows selected, a warning is shown and nothing is removed or confirmed.
        If Lista_Filiais.SelectedItems.Count = 0 Then
            Dim _Dlg_Aviso As New Dialogo(Tela_Raiz, Tela_Em_Si,
                "Atenção", "Selecione ao menos uma filial para remover.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                Nothing, B_Apagar_Filiais)

            Exit Sub

        End If

        Dim _Selecionados As New List(Of View_Funcionarios_Filiais_Permitido)
        ' The selected rows are copied into a new list and passed as the dialog's extra
        ' parameters, so the completion handler works on this set and not on whatever is selected
        ' when the dialog closes.
        _Selecionados.AddRange((From A As View_Funcionarios_Filiais_Permitido In Lista_Filiais.SelectedItems Select A))

        _Dlg_Apagar_Filiais = New Dialogo(Tela_Raiz, Tela_Em_Si, "Remover", "Deseja realmente remover a(s) filial(ais) selecionada(s) ?",
                                    {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", Tamanhos_Dialogo_Modal.Pequeno,
                                    _Selecionados, B_Apagar_Filiais)

    End Sub
    Private Sub _Dlg_Apagar_Permitidas_Dialogo_Concluido(Dialogo As Dialogo, e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles _Dlg_Apagar_Filiais.Dialogo_Concluido

        ' The dialog offers "Sim" and "Não" with "Não" as the default, so only an explicit "Não"
        ' cancels here.
        If Dialogo.Botao_Selecionado = "Não" Then Exit Sub

        Dim _Mensagem As String = ""

        Dim _Permitidas_Remover As List(Of View_Funcionarios_Filiais_Permitido) = e.Parametros_Adicionais

        ' Branches are removed one at a time and the loop stops at the first error message;
        ' earlier removals stay done. With three rows selected and the second failing, the first
        ' is removed and the third is left in place.
        For _Index As Integer = 0 To _Permitidas_Remover.Count - 1

            _Mensagem = Controlador.Remove_Filial(_Permitidas_Remover(_Index).Codigo)

            If _Mensagem <> "" Then

                Dim _Dlg_Aviso As New Dialogo(Tela_Raiz, Tela_Em_Si, "Erro", _Mensagem,
                                Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno)

                Exit Sub

            End If

        Next

    End Sub

    ''' <summary>
    ''' Each selected branch is passed to Controlador.Adiciona_Filial, and a non-empty return string
    ''' is treated as a failure message.
    ''' </summary>
    Public Sub Buscou_Filial(Entidades_Selecionadas As List(Of Filiais))

        Dim _Mensagem As String = ""
        Dim _Entidades_Validas As String = ""

        B_Adicionar_Filial.Focus()

        If Entidades_Selecionadas.Count = 0 Then Exit Sub

        For _Index As Integer = 0 To Entidades_Selecionadas.Count - 1

            ' The count is rechecked before every add. With seven branches listed and four
            ' selected, two are added, the limit dialog appears on the third pass, and the method
            ' returns without showing any messages gathered so far.
            If Controlador.Lista_Filiais.Count = 9 Then
                Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                    "Atenção", "É possível adicionar apenas 9 filiais.", Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
                    Nothing, B_Adicionar_Filial, Nothing, "", TextAlignment.Center)
                Exit Sub
            End If

            Dim _Retorno As String = Controlador.Adiciona_Filial(Entidades_Selecionadas(_Index).Codigo, Entidades_Selecionadas(_Index).Nome, Entidades_Selecionadas(_Index).Ordem)

            ' Messages are joined with a line break, so failures "A" and "B" become "A", newline,
            ' "B".
            If _Retorno <> "" Then _Mensagem &= If(_Mensagem = "", "", vbCrLf) & _Retorno

        Next

        ' _Mensagem holds the messages of every Adiciona_Filial call that failed, so this reports
        ' all of them.
        If _Mensagem <> "" Then

            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
            "Atenção", _Mensagem, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Pequeno,
            Nothing, B_Adicionar_Filial, Nothing, "", TextAlignment.Center)

        End If

    End Sub

    Private Sub Tela_Rel_Vendas_Varias_Filiais_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' The key is marked handled up front, and each branch that does not use the key sets
        ' Handled back to False so it keeps travelling.
        e.Handled = True

        ' The bitwise test is true whenever Control is held, even together with Shift or Alt.
        Dim _Ctrl_Pressionado As Boolean = (Keyboard.PrimaryDevice.Modifiers And ModifierKeys.Control) = ModifierKeys.Control

        Select Case e.Key

            Case Key.P

                If _Ctrl_Pressionado Then

                    ' Ctrl+P calls the print handler directly, but only while the print button is
                    ' enabled.
                    If btnImprimir.IsEnabled = True Then btnImprimir_Click()

                Else

                    e.Handled = False

                End If

            Case Key.Escape

                If Botoes_Controle_Tela.IsEnabled = True Then Botoes_Controle_Tela.Fechar()

            Case Else

                e.Handled = False

        End Select

    End Sub

    Private Sub Botoes_Controle_Tela_PreviewMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles Botoes_Controle_Tela.PreviewMouseDoubleClick

        ' Double-clicks on the control buttons are swallowed here and go no further.
        e.Handled = True

    End Sub

    Private Sub btnImprimir_Click() Handles btnImprimir.Click

        ' The wait screen goes up before any check, so each branch below that ends the print has
        ' to hide it.
        Exibir_Tela(_Tela_Espera, Tela_Raiz, Tela_Em_Si, False, 100, 0, True, Nothing, Nothing, True, Nothing)

        ' Clears error text left on fields by an earlier attempt before validation runs again.
        Funcoes.Limpa_Mensagens_Erro(Me)

        ' Without the Corporate flag, the wait screen is hidden and the exclusivity warning is
        ' shown in its completion callback.
        If Ambiente.Seguranca.Habilita_Corporate = False Then
            Ocultar_Tela(_Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                 "Atenção", "Esse relatório é exclusivo das versões Corporate / Corporate Plus.", Nothing, Nothing, False, "",
                                 Tamanhos_Dialogo_Modal.Pequeno, Nothing, btnImprimir, Nothing, "", TextAlignment.Center)
                         End Sub)
            Exit Sub
        End If

        ' Default focus target for the error dialog; the validation catches below point it at the
        ' field that failed.
        Dim _Controle_Foco As Object = btnImprimir

        Dim _Log As String

        Try

            ' If this call returns without an exception, the report itself is opened by
            ' Controlador_Pesquisa_Concluida when Terminou_Busca is raised.
            Controlador.Pesquisar_Vendas()

            ' The log entry is written only after Pesquisar_Vendas returns without throwing.
            _Log = "Imprimiu relatório - " & Ler_Nome(Me.Controlador.Tipo)

            Log.Escrever(S9_Classe_Dados.Util.Log.[Enum].Modulo.Relatorios,
                         S9_Classe_Dados.Util.Log.[Enum].Telas.Relatório_Movimento_Vendas_Varias_Filiais,
                         S9_Classe_Dados.Util.Log.[Enum].Acao_INTERMEDIARIO.Relatório, _Log)

        Catch ex As Excecoes.Validacao.Campo_Obrigatorio_Branco

            ' The exception's field name picks the control to focus. The two dates also get the
            ' message shown on the field, while "Filial" only moves focus to the add button.
            Select Case ex.Nome_Campo
                Case "Data Inicial"
                    _Controle_Foco = Dtp_Inicial
                    Dtp_Inicial.Mensagem_Erro = ex.Message

                Case "Data Final"
                    _Controle_Foco = Dtp_Final
                    Dtp_Final.Mensagem_Erro = ex.Message

                Case "Filial"
                    _Controle_Foco = B_Adicionar_Filial

            End Select

            ' The dialog is shown from the completion callback, so it appears only after the wait
            ' screen has been hidden.
            Ocultar_Tela(_Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                 "Atenção", ex.Message, Nothing, Nothing, False, "",
                                 Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(_Controle_Foco, UIElement), Nothing, "", TextAlignment.Center)
                         End Sub)

        Catch ex As Excecoes.Validacao.Campo_Corporate

            Select Case ex.Nome_Campo

                Case "Novo Código"
                    _Controle_Foco = cbo_Trocar
                    cbo_Trocar.Mensagem_Erro = ex.Message

            End Select

            Ocultar_Tela(_Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                 "Atenção", ex.Message, Nothing, Nothing, False, "",
                                 Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(_Controle_Foco, UIElement), Nothing, "", TextAlignment.Center)
                         End Sub)

        Catch ex As Excecoes.Validacao.Campo_Incorreto

            Select Case ex.Nome_Campo

                ' Only the "Filial Acesso" field name is handled, and focus returns to the print
                ' button because _Controle_Foco is not changed here.
                Case "Filial Acesso"
                    Ocultar_Tela(_Tela_Espera, 300, 0, True,
                                 Sub()
                                     Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                         "Erro", ex.Message, Nothing, Nothing, False, "",
                                         Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(_Controle_Foco, UIElement), Nothing, "", TextAlignment.Center)
                                 End Sub)

            End Select

        Catch ex As Exception
            Ocultar_Tela(_Tela_Espera, 300, 0, True,
                         Sub()
                             Dialogo.Exibir(Tela_Raiz, Tela_Em_Si,
                                 "Erro", ex.Message, Nothing, Nothing, False, "",
                                 Tamanhos_Dialogo_Modal.Pequeno, Nothing, CType(_Controle_Foco, UIElement), Nothing, "", TextAlignment.Center)
                         End Sub)
        End Try

    End Sub

    Private Sub Controlador_Pesquisa_Concluida() Handles Controlador.Terminou_Busca

        ' Retorno_Foco is set before the report opens so that focus goes back to the print button
        ' when the report closes.
        Relatorio.Retorno_Foco = btnImprimir

        Controlador.Abrir_Relatorio()

        ' Hiding the wait screen here ends the success path that btnImprimir_Click started.
        Ocultar_Tela(_Tela_Espera)

    End Sub


End Class
