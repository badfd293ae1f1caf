' A WPF user control on the client/supplier screen that manages the record's mailing-list groups
' and its opt-out and marketing-consent checkboxes. Adding opens a search window whose
' Selecionou_Entidade event feeds the chosen groups to Buscou_Grupo, which passes each one to the
' parent's Controlador_Mala. Removing asks for confirmation through a dialog that carries the
' selected rows, and its completion handler logs the action and removes them. Tela_Pai must be set
' before any handler runs, since every handler dereferences it, and Guarda_Dados_Persistentes is
' meant to run before Retorna_Dados_Persistentes.
Imports S9_Classe_Dados
Imports System.Windows
Imports S9_Funcoes

Public Class UC_Cli_For_Mala_Direta

#Region "Declaracao de Variaveis"


    ''' <summary>
    ''' Checkbox values kept between the two persistence methods; if Retorna runs without an earlier
    ''' Guarda, both are False.
    ''' </summary>
    Private Aux_Bloqueia_Mala, Aux_Autoriza_Marketing As Boolean

    ''' <summary>
    ''' Declared WithEvents so the Dialogo_Concluido handler below is wired; it is replaced on every
    ''' removal request.
    ''' </summary>
    Private WithEvents DLG_Apagar_Grupos As Dialogo

    Private _Tela_Pai As Tela_Cli_For

    Property Tela_Pai() As Tela_Cli_For
        Get
            Return _Tela_Pai
        End Get
        Set(ByVal value As Tela_Cli_For)
            _Tela_Pai = value
        End Set
    End Property

    ''' <summary>
    ''' Captures the checkbox state only while the label reports Pinado.
    ''' </summary>
    Public Sub Guarda_Dados_Persistentes()


        If Label_Bloqueia_Mala_Direta.Pinado Then

            ' IIf turns the nullable IsChecked into a Boolean, so an unset (Nothing) box is stored
            ' as False.
            Aux_Bloqueia_Mala = IIf(Bloqueia_Mala_Direta.IsChecked, True, False)
            Aux_Autoriza_Marketing = IIf(Autoriza_Mala_Direta_Marketing.IsChecked, True, False)

        End If

    End Sub

    Public Sub Retorna_Dados_Persistentes()

        If Label_Bloqueia_Mala_Direta.Pinado Then
            ' Writes the captured values onto the parent's current record rather than onto the
            ' checkboxes.
            _Tela_Pai.Controlador_Cli_For.Linha.Sem_Mala_Direta = Aux_Bloqueia_Mala
            _Tela_Pai.Controlador_Cli_For.Linha.Autoriza_Recebimento_Email_Marketing = Aux_Autoriza_Marketing
        End If


    End Sub


#End Region

#Region "Adicionar Grupo"

    Private Sub Adiciona_Grupo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Adicionar_Grupo.Click


        ' The search window returns its selection through the Selecionou_Entidade event, not a
        ' return value.
        Dim Busca As New S9_Utilitarios_Dados.Tela_Busca_Basicos(Of Grupos_Mala, Grupos_Mala)(_Tela_Pai.Tela_Raiz, _
                                                                                              _Tela_Pai.Tela_Em_Si, _
                                                                                              "Grupos de Mala Direta - Busca", _
                                                                                              B_Adicionar_Grupo, , , , , , , , , New Thickness(200, 70, 200, 70), B_Adicionar_Grupo)


        'Forçando o Dirty Checker a carregar, para associar a nova coleção ao antigo estado        
        _Tela_Pai.DChecker.Forcar_Carregar()


        ' The handler is attached after construction, and the selection is processed in
        ' Buscou_Grupo.
        AddHandler Busca.Selecionou_Entidade, AddressOf Buscou_Grupo

    End Sub

    Sub Buscou_Grupo(ByVal Entidades_Selecionadas As List(Of Grupos_Mala))

        Dim Msg_Erro As String = ""

        Me.B_Adicionar_Grupo.Focus()

        'Existe possibilidade da Busca retornar mais de um item selecionado agora a lista de exclusões utilizando CheckBox

        If IsNothing(Entidades_Selecionadas(0)) = True Then Exit Sub

        ' Ordem values of the groups the controller rejected.
        Dim Lista_Excluidos As New List(Of Integer)

        For i As Integer = 0 To Entidades_Selecionadas.Count - 1

            ' An empty string from Adiciona_Grupo means the group was added; anything else is an
            ' error text.
            Dim Aux_Msg_Erro As String = Me._Tela_Pai.Controlador_Cli_For.Controlador_Mala.Adiciona_Grupo(Entidades_Selecionadas(i).Ordem, Entidades_Selecionadas(i).Nome, Entidades_Selecionadas(i).Codigo)

            If (Aux_Msg_Erro <> "") Then

                ' Errors are joined with newlines, and the first one gets none; two failures "A"
                ' and "B" give "A", newline, "B".
                Msg_Erro = Msg_Erro & IIf(Msg_Erro.Trim.Length > 0, vbNewLine, "") & Aux_Msg_Erro

                Lista_Excluidos.Add(Entidades_Selecionadas(i).Ordem)

            End If

        Next

        'Removendo itens já selecionados (já constados na lista: ListaBox Cli_For_Mala)
        Lista_Excluidos.ForEach(Sub(O) Entidades_Selecionadas.RemoveAll(Function(P) P.Ordem = O))

        ' A single dialog is shown after the loop, so one rejection does not stop the remaining
        ' groups from being tried.
        If (Msg_Erro <> "") Then

            S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _
                                      _Tela_Pai.Tela_Em_Si, _
                                      "Atenção", _
                                      Msg_Erro, _
                                       , , False, , , , B_Adicionar_Grupo)
        End If


    End Sub


#End Region


#Region "Apagar Grupo"


    Private Sub B_Apagar_Grupo_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Apagar_Grupo.Click

        If Lista_Grupos_MalaDireta.SelectedItems.Count = 0 Then
            ' The constructor alone displays the message; Dlg is not used afterwards.
            Dim Dlg As New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Selecione ao menos um grupo para remover.", , , False, , , , B_Apagar_Grupo)
            Exit Sub
        End If

        'Forçando o Dirty Checker a carregar, para associar a nova coleção ao antigo estado        
        _Tela_Pai.DChecker.Forcar_Carregar()

        ' Copies the selection so the list stays intact until the confirmation dialog completes.
        Dim lstFiltroGrupos As New List(Of View_Cli_For_Grupos_Mala)
        lstFiltroGrupos.AddRange(
                From colunas As View_Cli_For_Grupos_Mala In Lista_Grupos_MalaDireta.SelectedItems.Cast(Of Object)()
                Select colunas)

        ' lstFiltroGrupos travels as the extra parameter and returns in e.Parametros_Adicionais.
        DLG_Apagar_Grupos = New Dialogo(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Remover", "Deseja realmente remover o(s) grupo(s) selecionado(s) ?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, False, "Não", , lstFiltroGrupos, B_Apagar_Grupo)


    End Sub

    Private Sub DLG_Apagar_Grupos_Dialogo_Concluido(ByVal Dialogo As S9_Funcoes.Dialogo, ByVal e As S9_Funcoes.Dialogo_Concluido_EventArgs) Handles DLG_Apagar_Grupos.Dialogo_Concluido
        Dim Msg_Erro As String = ""
        Dim Assinatura_Controle As System.Windows.Controls.Control = B_Apagar_Grupo
        Dim lstFiltroGrupos As List(Of View_Cli_For_Grupos_Mala) = CType(e.Parametros_Adicionais, List(Of View_Cli_For_Grupos_Mala))

        ' Only the "Não" button cancels; any other answer goes on to removal.
        If Dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        ' The log entry is written before removing and counts every selected group, whatever the
        ' loop's outcome.
        Dim Mensagem_Log As String = "Apagou " & lstFiltroGrupos.Count & " grupo(s) de mala direta do cliente Ordem:" & _Tela_Pai.Controlador_Cli_For.Linha.Ordem _
                        & " Código:" & _Tela_Pai.Controlador_Cli_For.Linha.Codigo & " Nome:" & _Tela_Pai.Controlador_Cli_For.Linha.Nome

        S9_Classe_Dados.Util.Log.Log.Escrever(S9_Classe_Dados.Util.Log.Enum.Modulo.Cadastros, S9_Classe_Dados.Util.Log.Enum.Telas.Cliente_Fornecedor, S9_Classe_Dados.Util.Log.Enum.Acao_BASICO.Apagar, Mensagem_Log)


        For i As Integer = 0 To lstFiltroGrupos.Count - 1

            ' Msg_Erro is overwritten on each pass; the first error shows a dialog and ends the
            ' loop, and groups removed before it stay removed.
            Msg_Erro = Me._Tela_Pai.Controlador_Cli_For.Controlador_Mala.Remove_Grupo(lstFiltroGrupos(i).Ordem_Grupo_Mala)

            If (Msg_Erro <> "") Then

                S9_Funcoes.Dialogo.Exibir(_Tela_Pai.Tela_Raiz, _Tela_Pai.Tela_Em_Si, "Erro", Msg_Erro, , , False, , , , B_Apagar_Grupo)

                Exit For

            End If
        Next

        If (Msg_Erro = "") Then

            ' With no groups left there is nothing to remove, so focus moves to the add button.
            If (Me._Tela_Pai.Controlador_Cli_For.Controlador_Mala.Lista.Count = 0) Then
                Me.B_Adicionar_Grupo.Focus()
            Else
                Me.B_Apagar_Grupo.Focus()
            End If

        End If

    End Sub

#End Region

    Private Sub Bloqueia_Mala_Direta_Checked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Bloqueia_Mala_Direta.Checked
        ' Blocking mailings clears and locks the marketing consent, keeping the two options
        ' mutually exclusive.
        Autoriza_Mala_Direta_Marketing.IsChecked = False
        Autoriza_Mala_Direta_Marketing.IsEnabled = False
    End Sub

    Private Sub Bloqueia_Mala_Direta_Unchecked(ByVal sender As Object, ByVal e As System.Windows.RoutedEventArgs) Handles Bloqueia_Mala_Direta.Unchecked
        ' Unblocking only re-enables the consent box and does not restore its earlier value.
        Autoriza_Mala_Direta_Marketing.IsEnabled = True
    End Sub


End Class
