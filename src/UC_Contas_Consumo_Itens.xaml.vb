' A WPF user control for adding or editing one item of a consumption bill, working against the
' parent screen's Controlador.Controlador_Itens, which holds the current item row (Linha) and the
' item list. On first Loaded a dirty checker begins watching Conteudo_Em_Si, and the save button
' is enabled only while there are unsaved changes. Saving runs in the save button's
' Valida_Gravacao event: the row is written, added to or merged into the list, logged, and the
' checker restarted. F2, F5 and Escape trigger save, new and back, and going back hides the
' control and returns focus to the parent.
#Region "Imports"

Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classe_Dados.Util.Log
Imports Enumeradores = S9_Classe_Dados.Util.Log.[Enum]
Imports S9_Classes
Imports S9_DirtyChecker
Imports S9_Excecao.Excecoes
Imports S9_Funcoes
Imports S9_Funcoes.Animacoes
Imports System.Runtime.CompilerServices

#End Region

Public Class UC_Contas_Consumo_Itens

#Region "Propriedades Gerais"

    ''' <summary>
    ''' Must be set before the control is used, since every handler reaches the controller and
    ''' buttons through it.
    ''' </summary>
    Public Property Tela_Pai As ConsumptionItemsScreen

    Private WithEvents _DChecker As DirtyChecker
    ''' <summary>
    ''' Decides the header text and which parent button receives focus when leaving.
    ''' </summary>
    Dim _Editando As Boolean = False

#End Region

#Region "Construtores e inicialização da tela"

    Public Sub New(Optional Editando As Boolean = False)

        ' Este método é exigido pelo Windows Form Designer.
        InitializeComponent()

        ' Adicione qualquer inicialização após a chamada InitializeComponent().
        _DChecker = New DirtyChecker

        If Editando Then
            _Editando = True
            Cabecalho.Text = "Editar Item - Conta de Consumo"
        End If

    End Sub

#End Region

#Region "Ocultar"

    Private Sub UC_Contas_Consumo_Itens_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        ' Marked handled up front; Case Else clears it so keys other than F2, F5 and Escape still
        ' bubble normally.
        e.Handled = True

        Select Case e.Key
            Case Key.F2

                'Gravar
                If Button_Gravar_Itens.IsEnabled Then
                    ' Focus moves to the button, off the field being typed in, before the save
                    ' runs.
                    Button_Gravar_Itens.Focus()
                    Button_Gravar_Itens.Gravar()
                End If

            Case Key.F5

                'Novo
                If Button_Novo_Itens.IsEnabled Then
                    Button_Novo_Click()
                End If

            Case Key.Escape

                'Voltar
                If Button_Voltar_Itens.IsEnabled Then
                    Button_Voltar_Click()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

    Private Sub UC_Contas_Consumo_Itens_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded

        'Esta verificação evita que o controle seja inicializado mais de uma vez.
        Static jaInicializado As Boolean = False

        ' Loaded can fire again when the control re-enters the visual tree; this per-instance
        ' Static flag keeps the checker from being re-attached and restarted with a new baseline.
        If jaInicializado Then
            Return

        Else
            jaInicializado = True

            _DChecker.Container = Conteudo_Em_Si
            ' Start records the current field values as the clean baseline that later edits are
            ' compared against.
            _DChecker.Start()

        End If

    End Sub

    Private Sub Button_Voltar_Click() Handles Button_Voltar_Itens.Click

        ' A False result means the user chose to stay, so the control is not hidden.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar_Itens, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Return
        End If

        ' _Voltar_Click_2 is passed as the callback that runs once hiding is done.
        Ocultar_Tela(Me,,,, AddressOf _Voltar_Click_2,, Nothing)

    End Sub

    Private Sub _Voltar_Click_2()

        If _Editando Then
            Tela_Pai.Button_Editar_Item.Focus()
        Else
            Tela_Pai.Button_Adicionar_Item.Focus()
        End If

    End Sub

#End Region

#Region "Gravação da tela"

    Private Sub Button_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles Button_Gravar_Itens.Valida_Gravacao

        Dim Mensagem As String = ""
        Dim Campo_a_Receber_Foco As Control = Button_Gravar_Itens

        Try

            ' An Ordem of zero marks an item not yet recorded; it is read before Gravar_Linha so
            ' the add-or-update choice reflects the row as it was before saving.
            Dim Novo As Boolean = Tela_Pai.Controlador.Controlador_Itens.Linha.Ordem = 0

            'Os itens são gravados na listagem:

            Tela_Pai.Controlador.Controlador_Itens.Gravar_Linha()

            ' The list may not exist yet when the first item of a bill is recorded.
            If Tela_Pai.Controlador.Controlador_Itens.Lista Is Nothing Then
                Tela_Pai.Controlador.Controlador_Itens.Inicia_Lista_Editavel()
            End If

            'Adicionado a lista de pai...
            If Novo Then

                ' The recorded entity is fetched back from Contexto_Lista by Ordem, and that
                ' instance, not the edited row, is what gets added to the list.
                Dim Item = (From Consumo_Item In Tela_Pai.Controlador.Controlador_Itens.Contexto_Lista.Set(Of Contas_Consumo_Itens)() Where Consumo_Item.Ordem = CType(Me.Tela_Pai.Controlador.Controlador_Itens.Linha(), Contas_Consumo_Itens).Ordem Select Consumo_Item).FirstOrDefault
                Tela_Pai.Controlador.Controlador_Itens.Lista.Add(Item)

                'Outro log deve ser gerado...

                Dim Mensagem_Log = "Adicionou o item " & Item.Descricao &
                    " no valor de " & Format(Item.Valor_Item, "#,##0.00") & " da conta de consumo com Número da Nota " &
                    CType(Me.Tela_Pai.Controlador.Linha, Contas_Consumo).NF_Numero & " e Data de Emissao " & CType(Me.Tela_Pai.Controlador.Linha, Contas_Consumo).Data_Emissao

                Log.Escrever(Enumeradores.Modulo.Contas_de_Consumo, Enumeradores.Telas.Contas_de_Consumo, Enumeradores.Acao_INTERMEDIARIO.UPDATE, Mensagem_Log)

            Else

                ' For an existing item, the list entry with the same Ordem is found, and the row's
                ' values are copied into it, leaving Ordem untouched.
                Dim Item = (From Linha2 In Tela_Pai.Controlador.Controlador_Itens.Lista
                            Where CType(Linha2, Contas_Consumo_Itens).Ordem = CType(Me.Tela_Pai.Controlador.Controlador_Itens.Linha(), Contas_Consumo_Itens).Ordem
                            Select CType(Linha2, Contas_Consumo_Itens)).FirstOrDefault

                If Item IsNot Nothing Then
                    Transfere_Dados(Tela_Pai.Controlador.Controlador_Itens.Linha, Item, {"Ordem"})
                End If

                Dim Linha_Item = CType(Me.Tela_Pai.Controlador.Controlador_Itens.Linha(), Contas_Consumo_Itens)
                Dim Mensagem_Log = "Alterou o item " & Linha_Item.Descricao &
                    " no valor de " & Format(Linha_Item.Valor_Item, "#,##0.00") & " da conta de consumo com Número da Nota " &
                    CType(Me.Tela_Pai.Controlador.Linha, Contas_Consumo).NF_Numero & " e Data de Emissao " & CType(Me.Tela_Pai.Controlador.Linha, Contas_Consumo).Data_Emissao

                Log.Escrever(Enumeradores.Modulo.Contas_de_Consumo, Enumeradores.Telas.Contas_de_Consumo, Enumeradores.Acao_INTERMEDIARIO.UPDATE, Mensagem_Log)

            End If

            ' Restarting sets the saved values as the new baseline, which turns the save button
            ' off again.
            _DChecker.Start()

        Catch ex_Dados As Validacao.Campo_Obrigatorio_Branco

            e.Ocorreu_Erro = True
            Mensagem = ex_Dados.Message

            ' Nome_Campo selects the field to flag and focus; any unlisted name leaves focus on
            ' the save button, with only the dialog shown.
            Select Case ex_Dados.Nome_Campo
                Case "Descrição"
                    Campo_a_Receber_Foco = Descricao
                    Descricao.Mensagem_Erro = ex_Dados.Message
                Case "Valor Item"
                    Campo_a_Receber_Foco = Valor_Item
                    Valor_Item.Mensagem_Erro = ex_Dados.Message
                Case "CFOP"
                    Campo_a_Receber_Foco = CFOP
                    CFOP.Mensagem_Erro = ex_Dados.Message
                Case "Natureza Base Cálculo"
                    Campo_a_Receber_Foco = Natureza_BC
                    Natureza_BC.Mensagem_Erro = ex_Dados.Message
                Case "CST ICMS"
                    Campo_a_Receber_Foco = CST_ICMS
                    CST_ICMS.Mensagem_Erro = ex_Dados.Message
                Case "CST PIS"
                    Campo_a_Receber_Foco = CST_PIS
                    CST_PIS.Mensagem_Erro = ex_Dados.Message
                Case "CST COFINS"
                    Campo_a_Receber_Foco = CST_COFINS
                    CST_COFINS.Mensagem_Erro = ex_Dados.Message
            End Select

        Catch ex As Exception
            e.Ocorreu_Erro = True
            Mensagem = ex.Message

        End Try

        ' An empty message means the save succeeded, so no dialog opens.
        If Mensagem <> "" Then
            Dialogo.Exibir(Tela_Raiz_Itens, Tela_Em_Si_Itens, "Atenção", Mensagem, , , , , Tamanhos_Dialogo_Modal.Medio, , Campo_a_Receber_Foco)
        End If

    End Sub

#End Region

#Region "Mudança de Registro"

    Private Sub Button_Novo_Click() Handles Button_Novo_Itens.Click

        If Not _DChecker.Confirma_Cancelar_Alteracoes(Button_Gravar_Itens, "Existem alterações não gravadas. Deseja sair assim mesmo?") Then
            Return
        End If

        ' _Editando is left as it was, so after this an edit-mode control still returns focus to
        ' the parent's edit button.
        Cabecalho.Text = "Novo Item - Contas de Consumo"

        ' The new item row is tied to the parent bill through the bill's Ordem.
        Tela_Pai.Controlador.Controlador_Itens.Nova_Linha(CType(Me.Tela_Pai.Controlador.Linha, Contas_Consumo).Ordem)

        Descricao.Focus()

    End Sub

#End Region

#Region "Alteração de Registro (Dirty Checker)"

    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Because F2 also checks IsEnabled, saving is possible only while the checker reports
        ' changes.
        Button_Gravar_Itens.IsEnabled = e.Dirty
    End Sub

#End Region

#Region "Preview Text Input"

    ''' <summary>
    ''' Evento que elimina as teclas inválidas do campo CST. Ex: Somente Números.
    ''' </summary>    
    Private Sub Campos_CST_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles CST_COFINS.PreviewTextInput, CST_ICMS.PreviewTextInput, CST_PIS.PreviewTextInput
        ' An empty return is taken as a rejected character, and marking the event handled keeps it
        ' out of the CST field.
        If Verifica_Tecla_Integer(e.Text, False) = "" Then
            e.Handled = True
        End If
    End Sub


#End Region
End Class
