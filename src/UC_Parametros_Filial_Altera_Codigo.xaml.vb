' A user control that changes the code of the branch record edited on the parent
' Tela_Parametros_Filial screen. The constructor stores the record's current code, and the control
' is its own DataContext so its properties can be bound from XAML. OK checks the new code in a
' fixed order: it must be filled in, differ from the current code, be unused by another branch,
' and the Bridge licence must be absent. Only then is it written into the parent controller's
' Linha, flagged dirty and logged, and the control hides. Cancel writes the stored code back, and
' F2 and Escape trigger OK and Cancel.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_DirtyChecker
Imports S9_Funcoes

Public Class UC_Parametros_Filial_Altera_Codigo
    Private _Tela_Pai As Tela_Parametros_Filial
    Public Property Codigo_Alterado As Int32
    Public Property Codigo_Atual As Int32

    Sub New(Tela_Pai As Tela_Parametros_Filial)

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Adicione qualquer inicialização depois da chamada InitializeComponent().
        _Tela_Pai = Tela_Pai
        ' This snapshot is taken once, at construction, and Cancel writes it back into
        ' Linha.Codigo unconditionally.
        Codigo_Atual = Tela_Pai.Controlador.Linha.Codigo
        DataContext = Me

        If Ambiente.Clientes.LanreTor_S Then
            ' In the LanreTor_S environment the new code is capped at 4 digits, both in typed
            ' length and in integer digits, so 9999 is the highest code accepted.
            CType(Text_Novo_Codigo, TextBox).MaxLength = 4
            Text_Novo_Codigo.Casas_Inteiras = 4
        End If

    End Sub

    Private Sub B_Cancelar_Click() Handles B_Cancelar.Click
        _Tela_Pai.Controlador.Linha.Codigo = Codigo_Atual
        Modulo_Animacoes.Ocultar_Tela(Me, 300, 0, True, Nothing, False, Nothing)
    End Sub

    Private Sub B_Ok_Click() Handles B_Ok.Click

        Dim Mensagem As String = ""
        ' Codigo_Alterado is an Int32, so an empty field stays at its default 0 and is caught here
        ' together with negative values.
        If Codigo_Alterado <= 0 Then
            Mensagem = "O campo 'Novo Código' deve ser preenchido."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, dialogo_botoes:=Dialogo.Botoes.Ok,
                           tamanho_dialogo:=Tamanhos_Dialogo_Modal.Alerta, Elemento_Foco_Apos_Fechar:=Text_Novo_Codigo)
            ' Each failed check shows the dialog, puts the same text on the numeric box as its
            ' error message and leaves the Linha untouched.
            CType(Text_Novo_Codigo, JaltaRioTextBoxNumerico).Mensagem_Erro = Mensagem
            Exit Sub
        ElseIf Codigo_Alterado = _Tela_Pai.Controlador.Linha.Codigo Then
            Mensagem = "O código informado é igual ao atual. Favor corrigir."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, dialogo_botoes:=Dialogo.Botoes.Ok,
                           tamanho_dialogo:=Tamanhos_Dialogo_Modal.Alerta, Elemento_Foco_Apos_Fechar:=Text_Novo_Codigo)
            CType(Text_Novo_Codigo, JaltaRioTextBoxNumerico).Mensagem_Erro = Mensagem
            Exit Sub
        End If

        ' A non-blank result is the branch that already holds the code, and it is shown in the
        ' message; blank or Nothing means the code is free.
        Dim Codigo_Ja_Existente As String = _Tela_Pai.Controlador.Busca_Codigo_Repetido(Codigo_Alterado)
        If String.IsNullOrWhiteSpace(Codigo_Ja_Existente) = False Then
            Mensagem = "O código informado já está em uso pela filial " & Codigo_Ja_Existente & "."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, dialogo_botoes:=Dialogo.Botoes.Ok,
                           tamanho_dialogo:=Tamanhos_Dialogo_Modal.Alerta, Elemento_Foco_Apos_Fechar:=Text_Novo_Codigo)
            CType(Text_Novo_Codigo, JaltaRioTextBoxNumerico).Mensagem_Erro = Mensagem
            Exit Sub
        End If

        ' The licence check comes after the input checks, so the Bridge block is reported only for
        ' an otherwise acceptable code.
        Dim Existe_Licenca_da_Funcao As Boolean = (New S9_Classes.Classe_Licencas).Verifica_Existencia_Licenca(S9_Ambiente.Enumerador.Licencas.Modulos.SERVIDOR_BRIDGE)
        If Existe_Licenca_da_Funcao Then
            Mensagem = "Essa função está bloqueada devido ao uso do módulo Bridge."
            Dialogo.Exibir(Tela_Raiz, Tela_Em_Si, "Atenção", Mensagem, dialogo_botoes:=Dialogo.Botoes.Ok,
                           tamanho_dialogo:=Tamanhos_Dialogo_Modal.Alerta, Elemento_Foco_Apos_Fechar:=Text_Novo_Codigo)
            CType(Text_Novo_Codigo, JaltaRioTextBoxNumerico).Mensagem_Erro = Mensagem
            Exit Sub
        End If

        Dim Msg_Log As String = "Vai alterar código da Filial - " & _Tela_Pai.Controlador.Linha.Codigo & " para " & Codigo_Alterado
        Util.Log.Log.Escrever(Modulo:=Util.Log.Enum.Modulo.CADASTROS, Tela:=Util.Log.Enum.Telas.FILIAL, Acao:=Util.Log.Enum.Acao_INTERMEDIARIO.INTERMEDIARIO_TELA_PAI, Msg:=Msg_Log)

        ' This local shadows the Codigo_Atual property and keeps the old code for the second log
        ' line before Linha.Codigo is overwritten.
        Dim Codigo_Atual As Int32 = _Tela_Pai.Controlador.Linha.Codigo

        _Tela_Pai.Controlador.Linha.Codigo = Codigo_Alterado

        ' The code is set in code rather than typed on the general tab, so its Codigo element is
        ' marked dirty explicitly through DirtyChecker.
        DirtyChecker.SetIsItemDirty(_Tela_Pai.UC_Geral.Codigo, True)

        Msg_Log = "Alterado código da Filial - " & Codigo_Atual & " para " & Codigo_Alterado
        Util.Log.Log.Escrever(Modulo:=Util.Log.Enum.Modulo.CADASTROS, Tela:=Util.Log.Enum.Telas.FILIAL, Acao:=Util.Log.Enum.Acao_INTERMEDIARIO.INTERMEDIARIO_TELA_PAI, Msg:=Msg_Log)

        ' Hides with default animation arguments, unlike Cancel, which passes explicit ones.
        Modulo_Animacoes.Ocultar_Tela(Me)

    End Sub

    Private Sub UC_Cli_For_Altera_Codigo_KeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Me.KeyDown
        ' Both shortcuts are marked handled and act only while their button is enabled, so a
        ' disabled button cannot be triggered by the keyboard.
        If e.Key = Key.F2 Then
            e.Handled = True
            If B_Ok.IsEnabled Then B_Ok_Click()
        End If
        If e.Key = Key.Escape Then
            e.Handled = True
            If B_Cancelar.IsEnabled Then B_Cancelar_Click()
        End If
    End Sub

#Region "Ajuda"

    ''' <summary>
    ''' Holds the help popup between clicks so its state can be checked.
    ''' </summary>
    Dim dce As Ajuda_Alterar_Codigo_CliFor
    Private Sub B_Ajuda_Alterar_Codigo_MouseUp(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles B_Ajuda_Alterar_Codigo.MouseUp
        ' A new popup is created only when none exists or the last one is closed, so repeated
        ' clicks do not stack popups.
        If dce Is Nothing OrElse dce.Situacao = JaltaRioPopup_Situacao.Fechado Then
            dce = New Ajuda_Alterar_Codigo_CliFor
            dce.Mostrar(Me, B_Ajuda_Alterar_Codigo)
        End If
        ' Moves keyboard focus to the next element after the help button is clicked.
        Me.MoveFocus(New System.Windows.Input.TraversalRequest(Input.FocusNavigationDirection.Next))
    End Sub

#End Region

End Class
