' A WPF user control for reviewing the items of a movement, usually one being imported from an
' NF-e XML, before it is confirmed. The Classe_Movimento passed in is also the DataContext. The
' constructor decides whether the ICMS combo offers CSOSN codes instead of CST codes. Verificar
' scans the product list and writes its findings to TextBlock_Verificacao. Save validation runs it
' in CFOP-only mode and calls Gravar only on success; Gravar recomputes the summed totals and
' raises Confirmou, while Fechar reloads the row and raises Fechou_Tela.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports System.Windows.Media.Animation
Imports JaltaRio_Classe_Dados
Imports JaltaRio_Funcoes
Imports JaltaRioControls
Imports S9_Classe_Dados
Imports S9_Classes
Imports S9_Funcoes
Imports S9_Sync_Classes

Partial Public Class ImportarXmlProdutoGeralControl
    Implements INotifyPropertyChanged

#Region "Eventos"

    ''' <summary>
    ''' Raised by Fechar, after Acha1 has been called with the current row's Ordem.
    ''' </summary>
    Public Event Fechou_Tela()
    ''' <summary>
    ''' Raised by Gravar after the summed values have been recalculated, at most once per instance
    ''' because of _Executou_Gravar.
    ''' </summary>
    Public Event Confirmou()

    ''' <summary>
    ''' Set from the constructor; the setter raises PropertyChanged with the property name so
    ''' bindings to this control refresh.
    ''' </summary>
    Public Property Somente_Leitura As Boolean
        Get
            Return _Somente_Leitura
        End Get
        Set(value As Boolean)
            _Somente_Leitura = value
            Envia_Propriedade_Alterada("Somente_Leitura")
        End Set
    End Property
    Private _Somente_Leitura As Boolean
    ''' <summary>
    ''' Defaults to True through the constructor's optional argument; the setter notifies bindings
    ''' like Somente_Leitura.
    ''' </summary>
    Public Property Permite_Sair_Sem_Gravar As Boolean
        Get
            Return _Permite_Sair_Sem_Gravar
        End Get
        Set(Value As Boolean)
            _Permite_Sair_Sem_Gravar = Value
            Envia_Propriedade_Alterada("Permite_Sair_Sem_Gravar")
        End Set
    End Property
    Private _Permite_Sair_Sem_Gravar As Boolean

    ''' <summary>
    ''' Assigned through its backing field in the constructor and never replaced, so it is the same
    ''' object used as the DataContext.
    ''' </summary>
    Public ReadOnly Property Controlador_Movimento As Classe_Movimento

#End Region

    Public Sub New(Controlador_Movimento As Classe_Movimento, Optional ByVal Somente_Leitura As Boolean = False, Optional Permite_Sair_Sem_Gravar As Boolean = True)
        InitializeComponent()

        _Controlador_Movimento = Controlador_Movimento
        Me.Somente_Leitura = Somente_Leitura
        Me.Permite_Sair_Sem_Gravar = Permite_Sair_Sem_Gravar

        ' XAML bindings resolve against the movement controller itself, not against this control.
        DataContext = _Controlador_Movimento

        DirectCast(Aba_Impostos.UserControl, VerificarImpostosXml).Datagrid_Itens.SelectedItem = Nothing

        If (Controlador_Movimento.Importando_XML) Then
            ' When the configuration says ICMS is not taken from the XML, only the supplier's
            ' Simples Nacional flag decides whether CSOSN codes are used.
            If (Controlador_Movimento.Controlador_Importacao_XML.Controlador_Configuracoes.CONSIDERAR_ICMS = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Movimento.Importar_XML_ICMS.Nao_Importar_Impostos_ICMS_do_XML)) Then
                If (Controlador_Movimento.Controlador_Cli_For.Linha.Usar_Impostos_Simples_Nacional) Then
                    Aplicar_Usa_CSOSN()
                End If
            Else
                ' Only the first det item is inspected; if its ICMS contains any of the six ICMSSN
                ' groups, the whole screen switches to CSOSN.
                Dim ICMS_Item = Controlador_Movimento.Controlador_Importacao_XML.NFe_Serializada.nfeProc.NFe.infNFe.det.First.imposto.ICMS
                If (ICMS_Item IsNot Nothing) AndAlso ((ICMS_Item.ICMSSN101 IsNot Nothing) OrElse (ICMS_Item.ICMSSN102 IsNot Nothing) OrElse (ICMS_Item.ICMSSN201 IsNot Nothing) OrElse (ICMS_Item.ICMSSN202 IsNot Nothing) OrElse (ICMS_Item.ICMSSN500 IsNot Nothing) OrElse (ICMS_Item.ICMSSN900 IsNot Nothing)) Then
                    Aplicar_Usa_CSOSN()
                End If
            End If
        Else
            ' A nonzero Ordem uses the CRT stored on the movement row; with Ordem 0 the current
            ' branch's CRT is used instead. In both cases only CRT 1 selects CSOSN.
            If (Controlador_Movimento.Linha.Ordem <> 0) Then
                If (Controlador_Movimento.Linha.CRT = 1) Then
                    Aplicar_Usa_CSOSN()
                End If
            Else
                If (S9_Ambiente.Ambiente.Filial_Atual.Instancia.CRT = 1) Then
                    Aplicar_Usa_CSOSN()
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Becomes True in Aplicar_Usa_CSOSN and is never set back to False in this class.
    ''' </summary>
    Public Usa_CSOSN As Boolean = False
    ''' <summary>
    ''' Reaches the ICMS tab through two nested DirectCasts, which throw InvalidCastException if
    ''' those tabs host other control types. It then swaps the combo source for the CSOSN list and
    ''' relabels its header.
    ''' </summary>
    Private Sub Aplicar_Usa_CSOSN()

        Usa_CSOSN = True

        With DirectCast(DirectCast(Aba_Impostos.UserControl, VerificarImpostosXml).Aba_ICMS.UserControl, UC_Movimento_Verificar_Impostos_XML_ICMS)
            .ComboBox_CST_ICMS.ItemsSource = Classe_Fonte_Dados_Basica(Of Combos_Classe_Imposto_ICMS_CSOSN).Instancia.Lista
            .TextBlock_CST_CSOSN_ICMS.Text = "CSOSN"
        End With

    End Sub

    ''' <summary>
    ''' The flag stays set while frete and despesa acessória are summed, for both Linha and
    ''' Totalizador_Exportacao. It is cleared before the single explicit
    ''' Calcula_Campos_Totalizadores call, so the totals are computed after all four sums exist.
    ''' </summary>
    Private Sub Slider_Passos_SelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles Slider_Passos.SelectionChanged

        Controlador_Movimento.FLAG_Nao_Calcular_Campos_Totalizadores = True

        Controlador_Movimento.Calcula_Frete_Valor_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_Despesa_Acessoria_Somada(Controlador_Movimento.Linha)

        Controlador_Movimento.Calcula_Frete_Valor_Somado(Controlador_Movimento.Totalizador_Exportacao)
        Controlador_Movimento.Calcula_Despesa_Acessoria_Somada(Controlador_Movimento.Totalizador_Exportacao)

        Controlador_Movimento.FLAG_Nao_Calcular_Campos_Totalizadores = False

        Controlador_Movimento.Calcula_Campos_Totalizadores(Controlador_Movimento.Totalizador_Exportacao)

    End Sub

#Region "INotifyPropertyChanged"

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' Public so other code can raise PropertyChanged for any property name of this control.
    ''' </summary>
    Public Sub Envia_Propriedade_Alterada(Nome_Propriedade As String)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(Nome_Propriedade))
    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Tracks whether the "Minha Lista" panel is shown. It is changed only in
    ''' Mostra_Esconde_Minha_Lista, and Verificar reads it.
    ''' </summary>
    Private _Menu_Aberto As Boolean = False
    Public Sub B_Minha_Lista_Click() Handles B_Minha_Lista.Click
        Mostra_Esconde_Minha_Lista()
    End Sub

    ''' <summary>
    ''' Toggles the panel. With Somente_Esconder True, a closed panel is left alone and an open one
    ''' is hidden, so the panel is never opened by that call.
    ''' </summary>
    Public Sub Mostra_Esconde_Minha_Lista(Optional ByVal Somente_Esconder As Boolean = False)

        If (Not _Menu_Aberto) And (Somente_Esconder) Then
            Exit Sub
        End If

        ' The new Storyboard is replaced at once by a resource. FindResource throws if the key is
        ' missing from the resources.
        Dim sb As New Storyboard

        If (Not _Menu_Aberto) Then
            _Menu_Aberto = True
            sb = DirectCast(FindResource("Mostra_Minha_Lista"), Storyboard)
        Else
            sb = DirectCast(FindResource("Esconde_Minha_Lista"), Storyboard)
            _Menu_Aberto = False
        End If

        sb.Begin()

        ' Focus goes back to the toggle button after either animation starts.
        B_Minha_Lista.Focus()

    End Sub

    ''' <summary>
    ''' Only CFOP checks gate the save. A failure marks e.Ocorreu_Erro and skips Gravar, so
    ''' Confirmou is not raised.
    ''' </summary>
    Private Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs) Handles B_Gravar.Valida_Gravacao

        If (Not Verificar(True)) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        Gravar()

    End Sub

    Private Sub B_Voltar_Click(sender As Object, e As RoutedEventArgs) Handles B_Voltar.Click

        Fechar()

    End Sub

#End Region
    ''' <summary>
    ''' Guards Gravar so the recalculation and Confirmou happen at most once, even if validation
    ''' succeeds again.
    ''' </summary>
    Private _Executou_Gravar As Boolean
#Region "Métodos Privados"

    ''' <summary>
    ''' Recomputes the summed ICMS Simples base and value, frete, despesa, product and service
    ''' totals, and discount on Linha. The import controller then adjusts the CST/CSOSN values
    ''' before Confirmou is raised.
    ''' </summary>
    Private Sub Gravar()

        If (_Executou_Gravar) Then Exit Sub

        _Executou_Gravar = True


        Controlador_Movimento.Calcula_ICMS_Simples_Base_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_ICMS_Simples_Valor_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_Frete_Valor_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_Despesa_Acessoria_Somada(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_Preco_Total_Prod_Sem_Desc_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_Preco_Total_Serv_Sem_Desc_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Calcula_Desconto_Valor_Somado(Controlador_Movimento.Linha)
        Controlador_Movimento.Controlador_Importacao_XML.Corrigir_Valores_CST_CSOSN_Nao_Utilizada()

        RaiseEvent Confirmou()

    End Sub

    ''' <summary>
    ''' Reached from B_Voltar and from Escape. Save does not pass through here.
    ''' </summary>
    Private Sub Fechar()

        Controlador_Movimento.Acha1(Controlador_Movimento.Linha.Ordem, False, False)

        RaiseEvent Fechou_Tela()

    End Sub

    Private Sub B_Verificar_Click() Handles B_Verificar.Click

        Verificar()

    End Sub

    ''' <summary>
    ''' Returns True only when no item produced a message. Somente_CFOP skips the CST and import
    ''' declaration checks, but the CFOP checks always run. Line numbers in the messages are the
    ''' 1-based position in Lista_Produtos_Sem_Excluidos_Tipo.
    ''' </summary>
    Private Function Verificar(Optional ByVal Somente_CFOP As Boolean = False) As Boolean

        Dim Ja_Mostrou_Mensagem As Boolean = False
        Dim Mensagem As String = ""

        For Item = 0 To Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos_Tipo.Count - 1

            With Controlador_Movimento.Controlador_Itens.Lista_Produtos_Sem_Excluidos_Tipo(Item)

                If (Not Somente_CFOP) Then

                    If (.Linha_Banco_Dados.ICMS_CST_CSOSN = "") Then
                        Mensagem &= "Não existe CST de ICMS para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                        Ja_Mostrou_Mensagem = True
                    End If
                    If (.Linha_Banco_Dados.IPI_CST = "") Then
                        Mensagem &= "Não existe CST de IPI para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                        Ja_Mostrou_Mensagem = True
                    End If
                    If (.Linha_Banco_Dados.PIS_COFINS_CST = "") Then
                        Mensagem &= "Não existe CST de PIS/COFINS para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                        Ja_Mostrou_Mensagem = True
                    End If
                    ' A missing DI controller and an empty DI list are reported the same way.
                    If (.Controlador_Prod_Serv_DI Is Nothing) OrElse (.Controlador_Prod_Serv_DI.Lista.Count = 0) Then
                        Mensagem &= "Não existe Declaração de Importação para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                        Ja_Mostrou_Mensagem = True
                    End If

                End If

                ' Services are validated against the service CFOP fields and every other type
                ' against the product CFOP fields.
                If (.Linha_Banco_Dados.Tipo = Ex_Enumeradores.Ler_Codigo(S9_Ambiente.Enumerador.Tipos_Prod_Serv.Servico)) Then

                    If (.Linha_Banco_Dados.Ordem_CFOP_Serv_NF = 0) Then
                        Mensagem &= "Não existe CFOP para o serviço " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                        Ja_Mostrou_Mensagem = True
                    Else
                        ' For Entrada movements the CFOP key must start with 1, 2 or 3, and for
                        ' any other direction with 5, 6 or 7. For example, key 5102 on an Entrada
                        ' fails because "5" is not in the first list.
                        If (Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada) Then
                            Dim L As New List(Of String) : L.Add("1") : L.Add("2") : L.Add("3")
                            If (Not L.Contains(.Detalhe_CFOP_Serv_NF.Valor_Chave.ToString.Chars(0))) Then
                                Mensagem &= "CFOP incorreto para o serviço " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                                Ja_Mostrou_Mensagem = True
                            End If
                        Else
                            Dim L As New List(Of String) : L.Add("5") : L.Add("6") : L.Add("7")
                            If (Not L.Contains(.Detalhe_CFOP_Serv_NF.Valor_Chave.ToString.Chars(0))) Then
                                Mensagem &= "CFOP incorreto para o serviço " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                                Ja_Mostrou_Mensagem = True
                            End If
                        End If
                    End If

                Else

                    If (.Linha_Banco_Dados.Ordem_CFOP_Prod_NF = 0) Then
                        Mensagem &= "Não existe CFOP para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                        Ja_Mostrou_Mensagem = True
                    Else
                        If (Controlador_Movimento.Entrada_Saida_Enum = S9_Ambiente.Enumerador.Movimento.Tipo_Movimento.Entrada) Then
                            Dim L As New List(Of String) : L.Add("1") : L.Add("2") : L.Add("3")
                            If (Not L.Contains(.Detalhe_CFOP_Prod_NF.Valor_Chave.ToString.Chars(0))) Then
                                Mensagem &= "CFOP incorreto para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                                Ja_Mostrou_Mensagem = True
                            End If
                        Else
                            Dim L As New List(Of String) : L.Add("5") : L.Add("6") : L.Add("7")
                            If (Not L.Contains(.Detalhe_CFOP_Prod_NF.Valor_Chave.ToString.Chars(0))) Then
                                Mensagem &= "CFOP incorreto para o produto " & .Linha_Banco_Dados.Codigo & " na linha " & Item + 1 & "." & Duplo_Enter()
                                Ja_Mostrou_Mensagem = True
                            End If
                        End If
                    End If
                End If

            End With

        Next

        ' When nothing was reported, the success text replaces the empty message.
        If (Not Ja_Mostrou_Mensagem) Then
            Mensagem = "Todos os campos referentes a CSTs, Declaração de Importação e CFOP estão preenchidos." & Duplo_Enter()
        End If

        TextBlock_Verificacao.Text = Mensagem

        ' The panel opens automatically only in CFOP-only mode, when problems were found and it is
        ' closed. A manual B_Verificar click only updates the text.
        If Not _Menu_Aberto Then
            If Somente_CFOP Then
                If Ja_Mostrou_Mensagem Then
                    Mostra_Esconde_Minha_Lista()
                End If
            End If
        End If


        Return (Not Ja_Mostrou_Mensagem)

    End Function

    ''' <summary>
    ''' Produces a blank line between consecutive messages.
    ''' </summary>
    Public Function Duplo_Enter() As String
        Return vbCrLf & vbCrLf
    End Function

#End Region

    ''' <summary>
    ''' Kept so repeated clicks create a new popup only when none exists or the previous one reports
    ''' Fechado.
    ''' </summary>
    Private Popup_Ajuda_Verificar As Ajuda_Importar_Xml_Movimento_Verificar
    Private Sub B_Ajuda_Verificar_MouseUp(sender As Object, e As MouseButtonEventArgs) Handles B_Ajuda_Verificar.MouseUp

        If Popup_Ajuda_Verificar Is Nothing OrElse Popup_Ajuda_Verificar.Situacao = JaltaRioPopup_Situacao.Fechado Then
            Popup_Ajuda_Verificar = New Ajuda_Importar_Xml_Movimento_Verificar
            Popup_Ajuda_Verificar.Mostrar(Me, B_Ajuda_Verificar, Nothing)
        End If

    End Sub

    ''' <summary>
    ''' Handled is set first and reset only for other keys. F2 and Escape are therefore consumed
    ''' even when their buttons are disabled or hidden and nothing runs.
    ''' </summary>
    Private Sub Tela_Movimento_Importar_XML_Produto_Geral_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown

        e.Handled = True

        Select Case e.Key

            Case Key.F2
                If B_Gravar.IsEnabled Then
                    B_Gravar.Gravar(False)
                End If

            Case Key.Escape
                If B_Voltar.IsVisible AndAlso B_Voltar.IsEnabled Then
                    Fechar()
                End If

            Case Else
                e.Handled = False

        End Select

    End Sub

End Class
