' Adapts the DAV-OS general settings screen. The constructor restyles the outer border, retitles
' the header and locks the first product-detail field. On load, the slider grid and the
' situation-types tab are hidden. Saving is gated by a permission check that runs before the base
' validation.
Imports System.Windows
Imports JaltaRioControls
Imports S9_Ambiente
Imports S9_Funcoes

Public Class Tela_Movimento_Ordem_Servico_Configuracoes_Gerais_Fiscal
    Inherits Tela_Movimento_Ordem_Servico_Configuracoes_Gerais

    Public Sub New()

        MyBase.New()
        ' Esse estilo somente é usado para a tela fiscal
        Dim Recursos As ResourceDictionary = CType(System.Windows.Application.LoadComponent(New Uri("/S9_Recursos;component/Buscas_Templates.xaml", UriKind.Relative)), ResourceDictionary)
        Dim Estilo As Style = CType(Recursos("Estilo_Borda_Externa_Configuracoes"), Style)
        Me.Borda_Cor_Fundo.Style = Estilo
        Me.Cab_Nome.Text = "DAV-OS - Configuração"
        Me.Botoes_Controle_Tela.Mostra_Acoplar_Desacoplar = False
        'Oculta o botão do oculto da descrição do produto
        Me.UC_Detalhes.B_Maiusc_Detalhe_1.Visibility = Visibility.Collapsed
        Me.UC_Detalhes.Text_Detalhe1.IsEnabled = False
    End Sub

    ''' <summary>
    ''' The Visibility binding is replaced before Collapsed is assigned, so the base screen's
    ''' original binding no longer drives the element and cannot show it again.
    ''' </summary>
    Private Sub Tornar_Collapsed(ByVal Elemento As FrameworkElement)
        Elemento.SetBinding(UIElement.VisibilityProperty, DirectCast(Nothing, String))
        Elemento.Visibility = Visibility.Collapsed
    End Sub

    ''' <summary>
    ''' This runs on Loaded rather than in the constructor, so the collapse is applied after the
    ''' base screen has set up these elements.
    ''' </summary>
    Private Sub Tela_Movimento_Ordem_Servico_Configuracoes_Gerais_Fiscal_Loaded(sender As System.Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
        Me.Tornar_Collapsed(Grid_Slider)
        Me.Tornar_Collapsed(Aba_Tipos_Situacoes)
    End Sub

    ''' <summary>
    ''' If the current user lacks Editar rights on DAVOS_Configuracao, the save is flagged as failed
    ''' and the base validation is skipped entirely; otherwise the base check decides.
    ''' </summary>
    Public Overrides Sub B_Gravar_Valida_Gravacao(sender As Object, e As Valida_GravacaoEventArgs)
        If Not Seguranca.Classe_Segurancas.Consultar_Seguranca(Ambiente.Usuario_Atual.Instancia.Ordem, "DAVOS_Configuracao", Seguranca.Classe_Segurancas.Tipo_Funcao.Editar, Me.B_Gravar, "", True) Then
            e.Ocorreu_Erro = True
            Exit Sub
        End If

        MyBase.B_Gravar_Valida_Gravacao(sender, e)
    End Sub
End Class
