' A WPF user control that lets the user view and edit the customer fields (name, document type and
' number, address) of the current row Linha of the parent screen's movement controller, which are
' reached through DataContext set to that screen. A DirtyChecker watching Grid_Conteudo enables
' the save button only while something has changed. Saving checks the document against the label
' chosen for the document type, with stricter rules for DAV_ECF and DAV_OS operations, then takes
' the current values as the new originals. Going back asks for confirmation, restores the
' originals if anything changed, and fades the control out before raising Fechou_Tela.
Imports S9_Funcoes
Imports S9_Classes
Imports S9_Ambiente.Enumerador
Imports S9_Ambiente.Enumerador.Movimento
Imports S9_Ambiente.Enumerador.Movimento.Telas
Imports S9_Funcoes.Funcoes
Imports System.Windows.Input
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Utilitarios_Dados
Imports S9_DirtyChecker
Imports S9_Classe_Dados
Imports S9_Ambiente
Imports S9_Funcoes.Animacoes
Imports System.Windows.Media.Animation

''' <summary>
''' The control edits the Linha row of the parent's controller directly, so edits are live on that
''' row and are undone by writing the snapshot fields back rather than by discarding a copy.
''' </summary>
Public Class ClientDataControl
    ''' <summary>
    ''' Raised only from the completion callback of the hide animation in B_Voltar_Click, so
    ''' listeners run after the control has faded out.
    ''' </summary>
    Public Event Fechou_Tela()

    <Flags()>
    Public Enum Campos As Integer
        Nenhum = 0
        Documento = 1
        Nome = 2
        Endereco = 4
    End Enum


    ''' <summary>
    ''' These texts are shown in Label_Documento and are also what B_Gravar_Valida_Gravacao switches
    ''' on to choose the document check, so a change here changes validation too.
    ''' </summary>
    Private Const LABEL_DOCUMENTO_CPF As String = "CPF"
    Private Const LABEL_DOCUMENTO_CNPJ As String = "CNPJ"
    Private Const LABEL_DOCUMENTO_DOC As String = "Doc. de Identificação"

    ''' <summary>
    ''' Created in the Loaded handler, not in the constructor, so it stays Nothing until the control
    ''' has loaded.
    ''' </summary>
    Private WithEvents _DChecker As DirtyChecker


    ''' <summary>
    ''' Snapshot of the row's customer fields, taken in the constructor and again after each
    ''' successful save, and written back by B_Voltar_Click when the user leaves with changes.
    ''' </summary>
    Private _Nome_Original As String
    Private _Tipo_Documento_Original As Integer?
    Private _Documento_Original As String
    Private _Endereco_Original As String
    Private _Numero_Original As String
    Private _Bairro_Original As String
    Private _Cidade_Original As String
    Private _UF_Original As String
    Private _CEP_Original As String

    ''' <summary>
    ''' Parent screen supplying Controlador_Movimento, whose Linha is the row being edited, and
    ''' Tipo_Tela, which decides the ECF/NFCE-specific rules.
    ''' </summary>
    Private _Tela_Pai As ITela_Movimento


    Private Sub _DChecker_DirtyChanged(sender As DependencyObject, e As DirtyChangedEventArgs) Handles _DChecker.DirtyChanged
        ' Keeps the save button, and therefore the F2 shortcut, available only while the checker
        ' reports unsaved changes.
        B_Gravar.IsEnabled = e.Dirty
    End Sub

    Private Sub UC_Movimento_Informacoes_Exportacao_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' Marked handled up front and cleared in Case Else, so only F2 and Escape are consumed and
        ' every other key keeps routing to parent elements.
        e.Handled = True

        Select Case e.Key
            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar_Valida_Gravacao()
                End If

            Case Key.Escape
                If B_Voltar.IsEnabled Then
                    B_Voltar_Click()
                End If

            Case Else
                e.Handled = False
        End Select
    End Sub


#Region " GRAVAÇÃO "
    ''' <summary>
    ''' Validates the document and name on the row, and on success snapshots the row as the new
    ''' originals and closes through B_Voltar_Click; on a failed check it shows a dialog, marks the
    ''' field and stays open.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao() Handles B_Gravar.Click
        ' Moves focus off the input fields first, so a field whose binding updates on focus loss
        ' has written its value into Linha before the checks read it.
        B_Voltar.Focus()

        ' The row stores the operation type as a string; it is mapped to Operacao_Saida here so
        ' the DAV_ECF and DAV_OS cases can be compared.
        Dim Operacao As Operacao_Saida = Ex_Enumeradores.Ler_Item(Of Operacao_Saida, String)(CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.Tipo_Operacao, False)

        ' The document is checked according to the label text set by
        ' Combo_Tipo_Cliente_SelectionChanged.
        Select Case Label_Documento.Text
            Case LABEL_DOCUMENTO_CPF
                If Not Verifica_CNPJ_CPF(CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente) Then
                    ' For DAV operations an invalid number is rejected even when it is empty, so
                    ' the document is mandatory there.
                    If Operacao = Operacao_Saida.DAV_ECF OrElse Operacao = Operacao_Saida.DAV_OS Then
                        Dialogo_Modal.Mostrar("Atenção", "Para operações DAV / DAV-OS deve ser informado CPF válido.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                        CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = ""
                        Campo_CPF_Dados_Do_Cliente.Mensagem_Erro = "CPF inválido"
                        Campo_CPF_Dados_Do_Cliente.Focus()
                        Exit Sub
                    ElseIf Not CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = "" Then
                        Dialogo_Modal.Mostrar("Atenção", "CPF inválido.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                        CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = ""
                        Campo_CPF_Dados_Do_Cliente.Mensagem_Erro = "CPF inválido"
                        Campo_CPF_Dados_Do_Cliente.Focus()
                        Exit Sub
                    End If
                End If
            Case LABEL_DOCUMENTO_CNPJ
                If Not Verifica_CNPJ_CPF(CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente) Then
                    If Operacao = Operacao_Saida.DAV_ECF OrElse Operacao = Operacao_Saida.DAV_OS Then
                        Dialogo_Modal.Mostrar("Atenção", "Para operações DAV / DAV-OS deve ser informado CNPJ válido.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                        CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = ""
                        Campo_CPF_Dados_Do_Cliente.Mensagem_Erro = "CNPJ inválido"
                        Campo_CPF_Dados_Do_Cliente.Focus()
                        Exit Sub
                    ElseIf Not CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = "" Then
                        Dialogo_Modal.Mostrar("Atenção", "CNPJ inválido.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                        CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = ""
                        Campo_CPF_Dados_Do_Cliente.Mensagem_Erro = "CNPJ inválido"
                        Campo_CPF_Dados_Do_Cliente.Focus()
                        Exit Sub
                    End If
                End If
            ' Any other document type is accepted without a check.
            Case LABEL_DOCUMENTO_DOC
        End Select

        ' A blank or whitespace name blocks saving only for DAV operations; other operations may
        ' save without a name.
        If String.IsNullOrWhiteSpace(CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Nome_Cliente) Then
            If Operacao = Operacao_Saida.DAV_ECF OrElse Operacao = Operacao_Saida.DAV_OS Then
                Dialogo_Modal.Mostrar("Atenção", "Para operações DAV / DAV-OS deve ser informado o nome.", Nothing, Nothing, Nothing, False, "OK", Tamanhos_Dialogo_Modal.Medio)
                Campo_Nome_Empresa.Mensagem_Erro = "O campo 'Nome' deve ser preenchido."
                Campo_Nome_Empresa.Focus()
                Exit Sub
            End If
        End If

        ' Armazena campos alterados para voltar valores caso usuário não confirme salvamento
        _Nome_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Nome_Cliente
        _Tipo_Documento_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Tipo_Documento
        _Documento_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente
        _Endereco_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Endereco_Cliente
        _Numero_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Numero_Cliente
        _Bairro_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Bairro_Cliente
        _Cidade_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Cidade_Cliente
        _UF_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_UF_Cliente
        _CEP_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_CEP_Cliente

        ' The snapshot now equals the row, so when B_Voltar_Click restores the originals it writes
        ' the saved values back unchanged and the edits are kept.
        _DChecker.Start()
        B_Voltar_Click()
    End Sub
#End Region

#Region " VOLTA "
    ''' <summary>
    ''' Refreshes the document label and input mask from the row's document type.
    ''' </summary>
    Private Sub Combo_Tipo_Cliente_SelectionChanged(sender As Object, e As Controls.SelectionChangedEventArgs) Handles Combo_Tipo_Cliente.SelectionChanged
        ' Both guards skip events that fire while the constructor is still running, before
        ' DataContext is assigned at its end.
        If _Tela_Pai Is Nothing Then Exit Sub
        If DataContext Is Nothing Then Exit Sub

        ' Type 0 gives CPF with an 11-digit mask, type 1 gives CNPJ with a 14-digit mask, and any
        ' other value a free 20-digit field with no check on save.
        Select Case CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Tipo_Documento
            Case 0
                Label_Documento.Text = LABEL_DOCUMENTO_CPF
                Campo_CPF_Dados_Do_Cliente.Mascara = "III.III.III-II"
            Case 1
                Label_Documento.Text = LABEL_DOCUMENTO_CNPJ
                Campo_CPF_Dados_Do_Cliente.Mascara = "II.III.III/IIII-II"
            Case Else
                Label_Documento.Text = LABEL_DOCUMENTO_DOC
                Campo_CPF_Dados_Do_Cliente.Mascara = "IIIIIIIIIIIIIIIIIIII"
        End Select
    End Sub

    ''' <summary>
    ''' Closes the control; it is both the Escape and back-button handler and the last step of a
    ''' successful save.
    ''' </summary>
    Private Sub B_Voltar_Click() Handles B_Voltar.Click
        ' Read before the confirmation so the restore below knows whether there were changes,
        ' whatever Confirma_Cancelar_Alteracoes does to the checker.
        Dim mudou As Boolean = _DChecker.IsDirty
        ' If the confirmation returns False the control stays open and the row keeps its edited
        ' values.
        If Not _DChecker.Confirma_Cancelar_Alteracoes(B_Gravar, "Existem alterações não gravadas. Deseja sair assim mesmo?", False) Then Exit Sub

        Dim sender As Object = Me.DataContext

        ' Volta campos alterados aos seus valores originais
        If mudou Then
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Nome_Cliente = _Nome_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Tipo_Documento = _Tipo_Documento_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente = _Documento_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Endereco_Cliente = _Endereco_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Numero_Cliente = _Numero_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Bairro_Cliente = _Bairro_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Cidade_Cliente = _Cidade_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_UF_Cliente = _UF_Original
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_CEP_Cliente = _CEP_Original
        End If

        ' Disabled before the animation so no key or click can reach the control while it fades
        ' out.
        Me.IsEnabled = False

        ' Hides the control over 300 and raises Fechou_Tela from the completion callback.
        Ocultar_Tela(Me, 300, 0, True, Sub() RaiseEvent Fechou_Tela(), False, Nothing)
    End Sub
#End Region

#Region " CONSTRUTOR "
    ''' <summary>
    ''' Campos_Obrigatorios marks which fields are required, and Exibir_Endereco_Completo shows the
    ''' number and extra address fields.
    ''' </summary>
    Public Sub New(Tela_Pai As ITela_Movimento, Campos_Obrigatorios As Campos, Exibir_Endereco_Completo As Boolean)
        ' Assigned before InitializeComponent so handlers raised during initialisation find the
        ' parent screen set.
        _Tela_Pai = Tela_Pai

        ' Esta chamada é exigida pelo designer.
        InitializeComponent()

        ' Armazena campos originais para voltar valores caso usuário não confirme salvamento
        _Nome_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Nome_Cliente

        ' On ECF and NFCE screens a row whose type is Documento is switched to CPF before the
        ' snapshot, so the switch becomes the original value and is not undone on back.
        If {Telas_Movimento.ECF, Telas_Movimento.NFCE}.Contains(_Tela_Pai.Tipo_Tela) AndAlso CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Tipo_Documento = Tipo_Documento_Nfce.Documento Then
            CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Tipo_Documento = Tipo_Documento_Nfce.CPF
            _Tipo_Documento_Original = Tipo_Documento_Nfce.CPF
        Else
            _Tipo_Documento_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Tipo_Documento
        End If


        _Documento_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Documento_Cliente
        _Endereco_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Endereco_Cliente
        _Numero_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Numero_Cliente
        _Bairro_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Bairro_Cliente
        _Cidade_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_Cidade_Cliente
        _UF_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_UF_Cliente
        _CEP_Original = CType(_Tela_Pai.Controlador_Movimento, JaltaRioClasse_Dados(Of S9_Classe_Dados.Movimento, S9DbContext)).Linha.NFCE_Cupom_CEP_Cliente


        ' Without this flag the number and extra address fields stay in their XAML visibility and
        ' the address field keeps its single column.
        If Exibir_Endereco_Completo Then
            Grid.SetColumnSpan(Campo_Endereco, 2)
            Grid_Numero.Visibility = Visibility.Visible
            Grid_Campos_Endereco.Visibility = Visibility.Visible
        End If

        Campo_Nome_Empresa.Requerido = Campos_Obrigatorios.HasFlag(Campos.Nome)
        Campo_CPF_Dados_Do_Cliente.Requerido = Campos_Obrigatorios.HasFlag(Campos.Documento)
        Campo_Endereco.Requerido = Campos_Obrigatorios.HasFlag(Campos.Endereco)
        ' The one Endereco flag controls the required state of all six address fields.
        Campo_Numero.Requerido = Campos_Obrigatorios.HasFlag(Campos.Endereco)
        Campo_Cidade.Requerido = Campos_Obrigatorios.HasFlag(Campos.Endereco)
        Campo_Bairro.Requerido = Campos_Obrigatorios.HasFlag(Campos.Endereco)
        Estado.Requerido = Campos_Obrigatorios.HasFlag(Campos.Endereco)
        CEP.Requerido = Campos_Obrigatorios.HasFlag(Campos.Endereco)

        ' Set last, so the bindings and the guard in Combo_Tipo_Cliente_SelectionChanged only see
        ' a fully prepared control.
        Me.DataContext = Tela_Pai
    End Sub
#End Region

    Private Sub UC_Movimento_Dados_Do_Cliente_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' A Static local in an instance method exists once per instance, so this set-up runs only
        ' on the first Loaded even if the control is loaded again.
        Static Fio As Boolean

        If Fio Then Exit Sub
        Fio = True

        _DChecker = New DirtyChecker
        _DChecker.Container = Grid_Conteudo
        ' Start is called after the fields have their bound values, so those values are the clean
        ' state and only the user's later edits enable saving.
        _DChecker.Start()

        Combo_Tipo_Cliente.Focus()
    End Sub

    ''' <summary>
    ''' Builds a new list on every read for the document type combo.
    ''' </summary>
    Public ReadOnly Property Lista_Tipo_Documento As Lista_Combo
        Get
            Dim R As New Lista_Combo

            ' On ECF and NFCE screens only enum items whose Adicional is True are offered; every
            ' other screen gets all items.
            If {Telas_Movimento.ECF, Telas_Movimento.NFCE}.Contains(_Tela_Pai.Tipo_Tela) Then
                R.AddRange(Ex_Enumeradores.Listar(Of Tipo_Documento_Nfce)(GetType(Tipo_Documento_Nfce), Nothing).Where(Function(A) A.Adicional = True))
            Else
                R.AddRange(Ex_Enumeradores.Listar(Of Tipo_Documento_Nfce)(GetType(Tipo_Documento_Nfce), Nothing))
            End If

            Return R
        End Get
    End Property
End Class
