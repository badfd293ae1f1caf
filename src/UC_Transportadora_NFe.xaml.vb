' Adds, edits and removes the authorized-document entries (at most ten CPF / CNPJ) of a transport
' record, all held in the parent screen's Controlador_Documentos_Autorizados_XML. Every handler
' works through Tela_Pai, which must be set before any button is clicked. Around each change the
' parent's DChecker is paused and then started again. Removal asks for confirmation first and
' saves at once. Adding and editing open a separate editor screen after the controller has been
' prepared with a new line or a located row.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes


Public Class UC_Tela_Transportadora_NFe

#Region "Preparando o terreno"

    Public Tela_Pai As UC_Tela_Transportadora

    ''' <summary>
    ''' Resolved through Tela_Pai on every read, so it follows whatever parent is currently
    ''' assigned.
    ''' </summary>
    Private ReadOnly Property Controlador As Classe_Frete_Transportadora
        Get
            Return Tela_Pai.Controlador
        End Get
    End Property

#End Region

#Region "Construtores e destruidores"

    Public Sub New()

        InitializeComponent()

    End Sub


#End Region

#Region "Funções e rotinas"

#End Region

#Region "Listas"

#End Region

#Region "Botoes"

    Private Sub Button_Remove_Documento_Click(sender As Object, e As RoutedEventArgs) Handles Button_Remover_Documento.Click

        ' Removal works on the whole multi-selection, so only an empty selection is rejected.
        If Lista_Documentos_Autorizados.SelectedItems.Count = 0 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                            "Atenção",
                           "Selecione ao menos um item para remover.", Nothing,
                           Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Escolhe_Altura,
                           Nothing, Button_Remover_Documento, Nothing)
            Exit Sub

        End If

        ' The dialog's default button is "Não"; removal only happens once the completion handler
        ' below sees a different choice.
        Dim Dialogo_Remove As Dialogo = New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                                                  "Remover", "Deseja realmente remover do banco de dados o(s) documento(s) autorizado(s)?",
                                                  {"Sim", "Não"},
                                                  {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"},
                                                  False, "Não",
                                                  Tamanhos_Dialogo_Modal.Escolhe_Altura,,
                                                  Button_Remover_Documento)

        AddHandler Dialogo_Remove.Dialogo_Concluido, AddressOf Dialogo_Remove_Concluido

    End Sub

    Private Sub Dialogo_Remove_Concluido(sender_dialogo As Dialogo, e As Dialogo_Concluido_EventArgs)

        ' The test compares the caption text, so it must match the "Não" passed in the button
        ' array above.
        If sender_dialogo.Botao_Selecionado = "Não" Then
            Exit Sub
        End If

        ' Paused before the list and storage change; the Finally block starts the checker again on
        ' both success and failure.
        Tela_Pai.DChecker.Pausado = True

        ' The selection is copied into its own list first, so the loop works on a fixed set of
        ' items rather than on the live selection, which may change as items leave the list.
        Dim Lista_Remove As List(Of Documentos_Autorizados_XML) = New List(Of Documentos_Autorizados_XML)(Lista_Documentos_Autorizados.SelectedItems.Cast(Of Documentos_Autorizados_XML)())

        For Each d_aut As Documentos_Autorizados_XML In Lista_Remove
            Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Lista.Remove(d_aut)
        Next

        Try

            ' Saves synchronously, so any storage failure is caught right here.
            Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Gravar_Lista_Sync()

        Catch ex As Exception

            ' On failure, pending changes are discarded and the removed items are added back to
            ' the in-memory list, which puts them at the end rather than in their former
            ' positions.
            Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Cancela_Alteracoes()
            For Each d_aut As Documentos_Autorizados_XML In Lista_Remove
                Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Lista.Add(d_aut)
            Next

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção",
                       "Erro ao remover o(s) documento(s) autorizado(s). " & vbNewLine & ex.Message,
                       Nothing, Nothing, False, "",
                       Tamanhos_Dialogo_Modal.Escolhe_Altura,, Button_Adicionar_Documento, Nothing)

        Finally

            Tela_Pai.DChecker.Start()

        End Try

        ' With nothing left to remove, focus goes back to the add button when the dialog closes.
        If Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Lista.Count = 0 Then
            sender_dialogo.Retorno_Foco = Button_Adicionar_Documento
        End If

    End Sub

    Private Sub Button_Adiciona_Documento_Click(sender As Object, e As RoutedEventArgs) Handles Button_Adicionar_Documento.Click

        Dim Tela_Novo_Doc_Autorizado As UC_Tela_Transportadora_NFe_Novo_Doc

        ' Ten is the cap, so a new line is refused once the list already holds ten entries.
        If Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Lista.Count = 10 Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                           "Atenção",
                           "O máximo aceito são 10 CPF / CNPJ.",
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Escolhe_Altura,
                           Nothing, Button_Adicionar_Documento, Nothing)
            Exit Sub

        End If

        Tela_Novo_Doc_Autorizado = New UC_Tela_Transportadora_NFe_Novo_Doc(Tela_Pai)
        Tela_Pai.DChecker.Pausado = True
        ' The new entry is tied to the current line's Ordem; this must be set before Nova_Linha
        ' creates the row.
        Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Ordem_Origem = Me.Controlador.Linha.Ordem
        Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Nova_Linha()
        ' The checker paused above is only started again when the editor screen raises
        ' Tela_Fechou.
        AddHandler Tela_Novo_Doc_Autorizado.Tela_Fechou, AddressOf Tela_Novo_Doc_Fechada
        Modulo_Animacoes.Exibir_Tela(Tela_Novo_Doc_Autorizado, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si)

    End Sub

    Private Sub Tela_Novo_Doc_Fechada()
        Tela_Pai.DChecker.Start()
    End Sub


    Private Sub B_Ajuda_Documentos_Autorizados_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Documentos_Autorizados.MouseUp

        ' A new help popup is created only if none exists or the previous one is closed, so
        ' repeated clicks do not stack popups.
        If Me.dth Is Nothing OrElse Me.dth.Situacao = JaltaRioControls.JaltaRioPopup_Situacao.Fechado Then
            dth = New Ajuda_Documentos_Autorizados_XML

            dth.Mostrar(Me, B_Ajuda_Documentos_Autorizados)
        End If

    End Sub

    Dim dth As Ajuda_Documentos_Autorizados_XML

    Private Sub Button_Editar_Documento_Click(sender As Object, e As RoutedEventArgs) Handles Button_Editar_Documento.Click

        Dim Tela_Novo_Doc_Autorizado As UC_Tela_Transportadora_NFe_Novo_Doc

        If Lista_Documentos_Autorizados.SelectedItem Is Nothing Then

            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si,
                           "Atenção",
                           "Selecione ao menos um documento autorizado para editar.",
                           Nothing, Nothing, False, "",
                           Tamanhos_Dialogo_Modal.Escolhe_Altura,
                           Nothing, Button_Editar_Documento, Nothing)
            Exit Sub

        End If

        Tela_Novo_Doc_Autorizado = New UC_Tela_Transportadora_NFe_Novo_Doc(Tela_Pai)
        ' Acha1 positions the controller on the selected entry's Ordem before the editor opens;
        ' with several items selected, only SelectedItem is edited.
        Tela_Pai.Controlador.Controlador_Documentos_Autorizados_XML.Acha1(CType(Lista_Documentos_Autorizados.SelectedItem, Documentos_Autorizados_XML).Ordem)
        Modulo_Animacoes.Exibir_Tela(Tela_Novo_Doc_Autorizado, Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si)

    End Sub

#End Region

End Class
