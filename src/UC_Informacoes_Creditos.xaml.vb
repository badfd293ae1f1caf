' Gathers a credit date range and branch for the enclosing Tela_Informacoes screen, then refreshes
' that screen's credit entries and available balance through its Controlador. The Tela_Pai lookup
' is shared by every handler, so they all need the control to sit inside a Tela_Informacoes. The
' date handlers clear the validation messages that the rebuild button sets. F10 triggers the same
' path as clicking the button.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports JaltaRioControls
Imports JaltaRio_Funcoes
Imports S9_Ambiente
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Utilitarios_Dados

Public Class UC_Informacoes_Creditos
    Public ReadOnly Property Tela_Pai As Tela_Informacoes
        Get
            ' A Static local in an instance property is kept per instance, so the visual tree is
            ' searched only until a parent is found. If the search returns Nothing, it is retried
            ' on the next access.
            Static Tabela_pai As Tela_Informacoes = Nothing
            If Tabela_pai Is Nothing Then Tabela_pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Informacoes)(Me, Nothing)
            Return Tabela_pai
        End Get
    End Property

    ''' <summary>
    ''' The checks run in order and only the first failure is reported. The dialog receives the
    ''' offending field, and that field also gets the error text. For example, a start date later
    ''' than the end date flags Data_Inicio.
    ''' </summary>
    Private Sub B_Credito_Remontar_Click() Handles B_Credito_Remontar.Click
        If IsNothing(Data_Inicio.Data_Selecionada) Then
            Dim msg = "O campo 'Data Inicial' deve ser preenchido. Favor corrigir."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Data_Inicio, Nothing, "", TextAlignment.Center, False, True, False)
            Data_Inicio.Mensagem_Erro = msg
        ElseIf IsNothing(Data_Fim.Data_Selecionada) Then
            Dim msg = "O campo 'Data Final' deve ser preenchido. Favor corrigir."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Data_Fim, Nothing, "", TextAlignment.Center, False, True, False)
            Data_Fim.Mensagem_Erro = msg
        ElseIf Data_Inicio.Data_Selecionada > Data_Fim.Data_Selecionada Then
            Dim msg = "O campo 'Data Inicial' não pode ser superior ao campo 'Data Final'. Favor corrigir."
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si, "Atenção", msg, Nothing, Nothing, False, "", Tamanhos_Dialogo_Modal.Medio, Nothing, Data_Inicio, Nothing, "", TextAlignment.Center, False, True, False)
            Data_Inicio.Mensagem_Erro = msg
        Else
            ' The range is copied into the controller before Pesquisar runs, so the search uses
            ' the dates just validated.
            Tela_Pai.Controlador.Classe_Credito_Lancamento.Data_Inicial = Data_Inicio.Data_Selecionada
            Tela_Pai.Controlador.Classe_Credito_Lancamento.Data_Final = Data_Fim.Data_Selecionada
            Tela_Pai.Controlador.Classe_Credito_Lancamento.Pesquisar(False)

            ' A branch with no saved value is passed as 0, for example when Valor_Salvar is
            ' Nothing.
            Tela_Pai.Controlador.Classe_Credito_Lancamento.Retorna_Saldo_Disponivel(Tela_Pai.Controlador.Linha.Ordem, CInt(If(Tela_Pai.Controlador.Classe_Credito_Lancamento.Detalhe_Filial.Valor_Salvar, 0)))
        End If
    End Sub

    Private Sub Filial_Credito_Clicou_Lupa(sender As Object, e As Clicou_LupaEventArgs) Handles Filial_Credito.Clicou_Lupa
        Tela_Pai.Controlador.Classe_Credito_Lancamento.Detalhe_Filial.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_Em_Si,
                                                          "Filiais - Busca", Filial_Credito, Nothing, Filial_Credito.Text, Nothing, Nothing, Nothing, "", Nothing, Nothing,
                                                          Nothing, Nothing, False, False, Ambiente.Estilo_Borda_Fundo_Modulos.Padrao, Nothing, 0, True, True, True, "")
    End Sub

    Private Sub UC_Informacoes_Creditos_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        ' WPF reports F10 as a system key, so it appears in SystemKey rather than Key.
        Select Case e.SystemKey
            Case Key.F10
                ' Focus moves to the button before the handler runs, so the input field loses
                ' focus first, as it would on a real click.
                B_Credito_Remontar.Focus()
                B_Credito_Remontar_Click()
                e.Handled = True
        End Select
    End Sub

    Private Sub UC_Informacoes_Creditos_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire again when the control re-enters the visual tree. The flag is kept per
        ' instance, so the caption is set only on the first load, while the branch field is
        ' focused on every load.
        Static permite_focus As Boolean
        Filial_Credito.Focus()
        If Not permite_focus Then
            permite_focus = True

            ' "C" and "F" choose specific captions, and any other type falls back to a generic
            ' one.
            If Tela_Pai.Controlador.Linha.Tipo = "C" Then
                TextBlock_Tipo_Cli_For.Text = "Crédito do Cliente"
            ElseIf Tela_Pai.Controlador.Linha.Tipo = "F" Then
                TextBlock_Tipo_Cli_For.Text = "Crédito da Empresa"
            Else
                TextBlock_Tipo_Cli_For.Text = "Crédito"
            End If
        End If
    End Sub

    ''' <summary>
    ''' A change in either date clears both fields' messages, because an order error involves both
    ''' of them. The Nothing checks cover events raised before both fields are assigned.
    ''' </summary>
    Private Sub Data_Inicio_Fim_Data_Selecionada_Changed(sender As Object, e As RoutedEventArgs) Handles Data_Inicio.Data_Selecionada_Changed, Data_Fim.Data_Selecionada_Changed
        If Not Data_Inicio Is Nothing Then
            Data_Inicio.Mensagem_Erro = ""
            Data_Inicio.Mensagem_Atencao = ""
        End If
        If Not Data_Fim Is Nothing Then
            Data_Fim.Mensagem_Erro = ""
            Data_Fim.Mensagem_Atencao = ""
        End If
    End Sub

    Private Sub Data_Inicio_Fim_TextChanged(sender As Object, e As TextChangedEventArgs) Handles Data_Inicio.TextChanged, Data_Fim.TextChanged
        If Not Data_Inicio Is Nothing Then
            Data_Inicio.Mensagem_Erro = ""
            Data_Inicio.Mensagem_Atencao = ""
        End If
        If Not Data_Fim Is Nothing Then
            Data_Fim.Mensagem_Erro = ""
            Data_Fim.Mensagem_Atencao = ""
        End If
    End Sub

End Class
