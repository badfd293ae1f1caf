' Drives a carrier-record data panel by reacting to its code, name, country, city, postal-code and
' create-link controls, and hands all data work to the controller that Tela_Pai exposes. Tela_Pai
' must therefore be assigned before any handler runs. Entering or generating a code loads that
' record through Tela_Pai.Editar. Lookup dialogs write what the user picks into
' Controlador.Controlador_Transportadora.Linha. _UC_CEP and _Pais_Com_Handler keep state between
' clicks, so handlers are not stacked on the same dialog or country object.
Imports S9_Utilitarios_Dados
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRio_Classe_Dados
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Ambiente
Imports S9_Ambiente.Enumerador
Imports JaltaRio_Funcoes
Imports System.Windows.Controls
Imports System.Windows
Imports System.Windows.Input

Public Class UC_Tela_Transportadora_Geral
    Public Tela_Pai As UC_Tela_Transportadora

#Region " Listas de Combo"

    ''' <summary>
    ''' Builds a new list on every read, passing Trata_Lista_Fisica_Juridica_Cliente as the filter
    ''' so that only the two wanted enum entries reach the combo.
    ''' </summary>
    Public ReadOnly Property Lista_Fisica_Juridica_Cliente As Lista_Combo
        Get
            Return Ex_Enumeradores.Listar(Of Fisica_Juridica_Cliente)(GetType(Fisica_Juridica_Cliente), AddressOf Trata_Lista_Fisica_Juridica_Cliente)
        End Get
    End Property

    ''' <summary>
    ''' Returns True only when the entry's code equals the code of Fisica or Juridica, so any other
    ''' value of the enum is left out.
    ''' </summary>
    Private Function Trata_Lista_Fisica_Juridica_Cliente(E As Enum_Combo) As Boolean
        Return {Ex_Enumeradores.Ler_Codigo(Fisica_Juridica_Cliente.Fisica), Ex_Enumeradores.Ler_Codigo(Fisica_Juridica_Cliente.Juridica)}.Contains(E.Codigo)
    End Function

#End Region

#Region "Controles Locais"

    Private WithEvents _UC_CEP As UC_CEP
    Private _Pais_Com_Handler As Object

#End Region

#Region " Botões do Corpo "

    ''' <summary>
    ''' Every handler reaches data through the parent screen, so a missing Tela_Pai fails with a
    ''' NullReferenceException on first use.
    ''' </summary>
    Private ReadOnly Property Controlador As Classe_Frete_Transportadora
        Get
            Return Tela_Pai.Controlador
        End Get
    End Property

    Public Sub Codigo_Clicou_Proximo_Codigo() Handles Codigo.Clicou_Proximo_Codigo
        ' Generates a code only when the field is empty, so a code already typed or loaded is
        ' never replaced.
        If Codigo.Text <> "" Then Exit Sub
        Controlador.Proximo_Codigo(Ex_Enumeradores.Ler_Codigo(Tipo_Transporte.Transportadora))
        ' Editar receives whatever Codigo.Text holds after Proximo_Codigo has run.
        Tela_Pai.Editar(Codigo.Text, True, Codigo.Text, False)
        Nome.Focus()
    End Sub

    Private Sub Codigo_PreviewMouseLeftButtonDown(ByVal sender As Object, ByVal e As System.Windows.Input.MouseButtonEventArgs) Handles Codigo.PreviewMouseLeftButtonDown
        If TypeOf e.OriginalSource Is UIElement Then ' Isso foi necessário para eliminar bug no desenho do controle.
            Dim Elemento = Arvore_Visual.Localiza_Visual_Parent(Of Button)(CType(e.OriginalSource, UIElement), Nothing)
            If Elemento IsNot Nothing AndAlso Not TypeOf Elemento Is Button Then Exit Sub
        End If
    End Sub

    Private Sub Codigo_LostFocus(sender As Object, e As RoutedEventArgs) Handles Codigo.LostFocus
        ' A disabled field, non-numeric text, or a value below 1 (such as "0" or "-3") ends the
        ' handler without loading anything.
        If Not Codigo.IsEnabled Then Exit Sub
        If Not IsNumeric(Codigo.Text) Then Exit Sub
        If Val(Codigo.Text) < 1 Then Exit Sub
        ' The control that takes focus decides the outcome. Moving to B_Novo skips the load, and
        ' moving to B_Gravar skips it when Busca_Codigo_Repetido returns False. Any other target,
        ' including B_Gravar when that call returns True, loads the code.
        Dim Elemento_recebeu_o_Foco = Keyboard.FocusedElement
        If TypeOf Elemento_recebeu_o_Foco Is Button Then
            Select Case CType(Elemento_recebeu_o_Foco, Button).Name
                Case Tela_Pai.B_Novo.Name
                    Exit Sub
                Case Tela_Pai.B_Gravar.Name
                    If Not Controlador.Busca_Codigo_Repetido(Codigo.Text) Then
                        Exit Sub
                    End If
            End Select
        End If
        Tela_Pai.Editar(Codigo.Text, True, Codigo.Text, False)
    End Sub

    Private Sub Nome_LostFocus(sender As Object, e As RoutedEventArgs) Handles Nome.LostFocus
        ' Duplicate-name checking applies only to a row not yet saved (Ordem 0).
        If Controlador.Linha.Ordem <> 0 Then Exit Sub
        ' Pushes the typed text into the bound row before the duplicate search runs.
        Nome.GetBindingExpression(TextBox.TextProperty).UpdateSource()
        Dim Codigo_Duplicado As Integer = Controlador.Busca_Nome_Repetido(Nome.Text)
        ' A result of 0 or less clears the warning. A positive result such as 12 shows "O nome
        ' digitado já está em uso pelo código 12."
        If Codigo_Duplicado <= 0 Then
            Nome.Mensagem_Atencao = ""
        Else
            Nome.Mensagem_Atencao = "O nome digitado" & " já está em uso pelo" & " código " & Codigo_Duplicado & "."
            Exit Sub
        End If
    End Sub

    Private Sub Pais_Busca_Clicou_Lupa(sender As Object, e As RoutedEventArgs) Handles Pais_Busca.Clicou_Lupa
        ' Subscribes once per Pais object, so repeated clicks do not add more focus-return
        ' handlers. A replaced Pais object gets its own handler.
        If _Pais_Com_Handler IsNot Controlador.Pais Then
            AddHandler Controlador.Pais.Selecionar_Selecionou_Entidade, Sub() Pais_Busca.Focus()
            _Pais_Com_Handler = Controlador.Pais
        End If
        Controlador.Pais.Selecionar(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Países - Busca", Inativo_Check, , Pais_Busca.Text, , , , "", , , New Thickness(200, 70, 200, 70), Pais_Busca)
    End Sub

    Private Sub Cidade_PreviewKeyDown(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Cidade.PreviewKeyDown
        ' The Down-arrow city search runs only when both Habilita_Corporate and the branch's
        ' Busca_Cidade_SetaBaixo flag are on.
        If Not Ambiente.Seguranca.Habilita_Corporate Then Exit Sub

        If e.Key = Key.Down Then
            If Not Ambiente.Filial_Atual.Instancia.Busca_Cidade_SetaBaixo Then Exit Sub
            ' The filter keeps only cities with Ordem above 0 and a non-empty name.
            Dim Busca As New Tela_Busca_Basicos(Of Cidades, Cidades)(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Cidades - Busca", Estado, Nothing, Cidade.Text, , _
                                                                     Function(A) A.Ordem > 0 And A.Cidade <> "",
                                                                     {"Cidade", "UF", "Ordem"},
                                                                     "Cidade", {"Cidade", "Estado"}, {300, 100}, New Thickness(200, 50, 200, 50), Cidade)
            ' Only the first selected entity's city name is copied into the row.
            AddHandler Busca.Selecionou_Entidade, Sub(Entidades_Selecionada) Controlador.Controlador_Transportadora.Linha.Cidade = Entidades_Selecionada.First.Cidade
        End If
    End Sub

#Region "CEP / Pesquisa Endereço"

    Private Sub CEP_Clicou_Lupa() Handles CEP.Clicou_Lupa
        ' Each click creates a new UC_CEP, and assigning it to the WithEvents field moves the
        ' Fechou_Tela and Concluiu_Pesquisa_Cep handlers to that instance.
        _UC_CEP = New UC_CEP()
        _UC_CEP.Exibir_Tela_Cep(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, CEP, CEP.Text)
    End Sub

    Private Sub _UC_CEP_Fechou_Tela() Handles _UC_CEP.Fechou_Tela
        Endereco.Focus()
    End Sub

    Private Sub UC_CEP_Concluiu_Pesquisa(ByVal Cep_Value As Logradouros_Detalhe) Handles _UC_CEP.Concluiu_Pesquisa_Cep
        Controlador.Controlador_Transportadora.Linha.CEP = Cep_Value.Cep
        ' The address is cut to its first 50 characters by Left, while the other fields are copied
        ' unchanged.
        Controlador.Controlador_Transportadora.Linha.Endereco = Left(Cep_Value.Tipo_Endereco, 50)
        Controlador.Controlador_Transportadora.Linha.Bairro = Cep_Value.Bairro
        Controlador.Controlador_Transportadora.Linha.Cidade = Cep_Value.Cidade
        Controlador.Controlador_Transportadora.Linha.Estado = Cep_Value.Estado
        Controlador.Pais.Valor_Chave = 1058
    End Sub

#End Region

#End Region

#Region " Botões do Corpo "

    Private Sub B_Criar_Cli_For_Click(ByVal sender As System.Object, ByVal e As System.Windows.RoutedEventArgs) Handles B_Criar_Cli_For.Click

        ' Creating a link requires a record that has already been found or saved.
        If Controlador.Linha.Ordem = 0 Then ' Significa que não há nenhuma ordem disponível
            Dialogo.Exibir(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Encontre ou grave uma Transportadora.", , , , , , , B_Criar_Cli_For)
            Exit Sub
        End If

        ' When a link already exists, the user must confirm the replacement. "Não" returns focus
        ' to the button, and any other choice opens the new screen.
        If Controlador.Controlador_Transportadora.Linha.Ordem_Cli_For > 0 Then
            Dim Alerta_Confirm As New Dialogo(Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si, "Atenção", "Deseja substituir o cadastro do Funcionário?", {"Sim", "Não"}, {"Estilo_Botao_Apagar", "Estilo_Botao_Busca"}, , "Não")
            AddHandler Alerta_Confirm.Dialogo_Concluido, Sub(D As Dialogo, Args As Dialogo_Concluido_EventArgs)
                                                             If D.Botao_Selecionado = "Não" Then
                                                                 B_Criar_Cli_For.Focus()
                                                                 Return
                                                             End If
                                                             Abrir_Novo_Cli_For()
                                                         End Sub
            ' The new screen then opens only from the dialog-completion handler, not here.
            Exit Sub
        End If

        Abrir_Novo_Cli_For()

    End Sub

    ''' <summary>
    ''' Opens a fresh UC_Transportadora_Cli_For each time, over the same root and current screen.
    ''' </summary>
    Private Sub Abrir_Novo_Cli_For()
        Exibir_Tela(New UC_Transportadora_Cli_For(), Tela_Pai.Tela_Raiz, Tela_Pai.Tela_em_Si)
    End Sub

#End Region

End Class
