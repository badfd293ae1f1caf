' Toggles whether the service and product tax sections of sibling tax panels can be used, by
' dimming and disabling their grids and showing or hiding overlay panels over them. The sibling
' panels and the owning configuration screen are found lazily through the properties below and
' cached per instance. The public methods should therefore run only once this control sits where
' those lookups can succeed. Callers pass a Boolean: False blocks a section and True restores it.
Imports System.Windows
Imports System.Windows.Controls
Imports S9_Classes
Imports JaltaRio_Funcoes.Arvore_Logica
Imports JaltaRio_Funcoes.Opacidade
Imports JaltaRio_Funcoes.Extensoes_Opacidade
''' <summary>
''' Interaction logic for UC_Classes_Impostos_Imposto_Outros.xaml
''' </summary>
Partial Public Class UC_Classes_Impostos_Imposto_Outros

#Region "Propriedades"
    Public ReadOnly Property UC_Impostos_Outros_Impressora_Fiscal As UC_Classes_Impostos_Imposto_Imp_Fiscal
        Get
            ' Static locals in an instance property keep one cached value per instance, so a panel
            ' that is found is never looked up again. A Nothing result is retried on the next
            ' read.
            Static _UC_Impostos_Impressora_Fiscal As UC_Classes_Impostos_Imposto_Imp_Fiscal = Nothing

            If _UC_Impostos_Impressora_Fiscal Is Nothing Then
                _UC_Impostos_Impressora_Fiscal = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_Imp_Fiscal)()
            End If

            Return _UC_Impostos_Impressora_Fiscal
        End Get
    End Property

    Public ReadOnly Property UC_Impostos_Outros_ISS As UC_Classes_Impostos_Imposto_Servicos
        Get
            Static _UC_Impostos_ISS As UC_Classes_Impostos_Imposto_Servicos = Nothing

            If _UC_Impostos_ISS Is Nothing Then
                ' Same lazy caching as the fiscal printer panel, resolved through Slider_Impostos.
                _UC_Impostos_ISS = Slider_Impostos.Retorna_UserControl(Of UC_Classes_Impostos_Imposto_Servicos)()
            End If

            Return _UC_Impostos_ISS
        End Get
    End Property

    Public ReadOnly Property Controlador As Classe_Classe_Imposto
        Get
            Static _Controlador As Classe_Classe_Imposto

            ' If this is read before Tela_Pai can be found, the value stays Nothing and Tela_Pai
            ' is asked again on the next read.
            If _Controlador Is Nothing Then
                _Controlador = Tela_Pai.Controlador
            End If

            Return _Controlador
        End Get
    End Property

    Public ReadOnly Property Tela_Pai As Tela_Configurar_Classes_Impostos
        Get
            Static _tela As Tela_Configurar_Classes_Impostos
            If _tela Is Nothing Then
                ' Walks up the logical tree from this control, so it finds the screen only after
                ' this control has been placed inside it.
                _tela = Localiza_Logical_Parent(Of Tela_Configurar_Classes_Impostos)(Me, Nothing)
            End If
            Return _tela
        End Get
    End Property
#End Region

#Region "Métodos Públicos"
    ''' <summary>
    ''' Changes both the service tax panel and the service area of the fiscal printer panel, so the
    ''' two always end in the same state.
    ''' </summary>
    Public Sub Mostra_Esconde_Abas_Servico(ByVal Exibir As Boolean)
        ' Blocking shows the overlay, then fades the content to 0.65 opacity and disables it.
        ' Restoring hides the overlay and collapses it when its fade ends, so it stops taking
        ' space and input, then returns opacity to 1.0.
        If Exibir = False Then
            'oculta
            UC_Impostos_Outros_ISS.Tela_Desabilitada_Serv.Exibir(100, 0, Nothing, True)
            Animar_Opacidade(UC_Impostos_Outros_ISS.Tela_Em_Si, -1, 0.65, 100, 0, Nothing, True)
            UC_Impostos_Outros_ISS.Tela_Em_Si.IsEnabled = False

            UC_Impostos_Outros_Impressora_Fiscal.Tela_Desabilitada_Imp_Fiscal_Servico.Exibir(100, 0, Nothing, True)
            Animar_Opacidade(UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Servico, -1, 0.65, 100, 0, Nothing, True)
            UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Servico.IsEnabled = False
        Else
            'exibe
            UC_Impostos_Outros_ISS.Tela_Desabilitada_Serv.Ocultar(100, 0, Sub() UC_Impostos_Outros_ISS.Tela_Desabilitada_Serv.Visibility = Visibility.Collapsed, True)
            Animar_Opacidade(UC_Impostos_Outros_ISS.Tela_Em_Si, -1, 1.0, 100, 0, Nothing, True)
            UC_Impostos_Outros_ISS.Tela_Em_Si.IsEnabled = True

            UC_Impostos_Outros_Impressora_Fiscal.Tela_Desabilitada_Imp_Fiscal_Servico.Ocultar(100, 0, Sub() UC_Impostos_Outros_Impressora_Fiscal.Tela_Desabilitada_Imp_Fiscal_Servico.Visibility = Visibility.Collapsed, True)
            Animar_Opacidade(UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Servico, -1, 1.0, 100, 0, Nothing, True)
            UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Servico.IsEnabled = True
        End If
    End Sub

    ''' <summary>
    ''' Works like the service toggle but only on the product area of the fiscal printer panel,
    ''' leaving the service tax panel untouched.
    ''' </summary>
    Public Sub Mostra_Esconde_Abas_Produtos(ByVal Exibir As Boolean)
        If Exibir = False Then
            'oculta
            UC_Impostos_Outros_Impressora_Fiscal.Tela_Desabilitada_Imp_Fiscal_Prod.Exibir(100, 0, Nothing, True)
            Animar_Opacidade(UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Produto, -1, 0.65, 100, 0, Nothing, True)
            UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Produto.IsEnabled = False
        Else
            UC_Impostos_Outros_Impressora_Fiscal.Tela_Desabilitada_Imp_Fiscal_Prod.Ocultar(100, 0, Sub() UC_Impostos_Outros_Impressora_Fiscal.Tela_Desabilitada_Imp_Fiscal_Prod.Visibility = Visibility.Collapsed, True)
            Animar_Opacidade(UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Produto, -1, 1.0, 100, 0, Nothing, True)
            UC_Impostos_Outros_Impressora_Fiscal.Grid_Tipo_Produto.IsEnabled = True
        End If
    End Sub
#End Region

End Class
