' Hosts the special outbound movement screen as a WPF control that plugs into the shared
' ITela_Movimento contract. The constructor binds the screen to itself, fixes its screen type, and
' builds a special-outbound controller with that type before asking it for a first line. On the
' first Loaded event it adds the product/service header control into its header grid. The typed
' controller property casts the same field the interface property returns. Apart from these
' members, the interface members have empty bodies, so calls return without acting and getters
' yield their type's default value.
Option Explicit On
Option Strict On

Imports System.Runtime.CompilerServices
Imports System.ComponentModel

Partial Public Class TelaSaidaEspecial
    Inherits JaltaRioControls.JaltaRioTela_Acoplavel
    Implements INotifyPropertyChanged
    Implements ITela_Movimento

    ''' <summary>
    ''' WithEvents lets Handles clauses in this partial class subscribe to the controller's events;
    ''' the constructor assigns it.
    ''' </summary>
    Protected WithEvents _Controlador_Movimento As S9_Classes.Classe_Movimento
    Public ReadOnly Property Controlador_Movimento As S9_Classes.Classe_Movimento Implements ITela_Movimento.Controlador_Movimento
        Get
            Return _Controlador_Movimento
        End Get
    End Property

    Public ReadOnly Property Controlador_Movimento_Tela_Saida As S9_Classes.Classe_Movimento_Saida_Tela_Saida_Especial
        Get
            ' DirectCast throws InvalidCastException if the field holds a different
            ' Classe_Movimento subtype, and returns Nothing if the field is Nothing; the
            ' constructor stores the special-outbound subtype, so the cast succeeds unless a
            ' derived class replaces the field.
            Return DirectCast(Me._Controlador_Movimento, S9_Classes.Classe_Movimento_Saida_Tela_Saida_Especial)
        End Get
    End Property

    Protected _Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento
    Public ReadOnly Property Tipo_Tela As S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento Implements ITela_Movimento.Tipo_Tela
        Get
            Return _Tipo_Tela
        End Get
    End Property

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Property Buscando_Movimento As Boolean Implements ITela_Movimento.Buscando_Movimento

    Public Property Tela_Atalho As Tela_Movimento_Atalho Implements ITela_Movimento.Tela_Atalho

    Public Sub New()

        InitializeComponent()
        ' Binding the screen to itself lets XAML bindings resolve directly against this class's
        ' properties, such as Controlador_Movimento and Buscando_Movimento.
        Me.DataContext = Me

        ' The screen type must be set first because the next line passes it into the controller's
        ' constructor.
        Me._Tipo_Tela = S9_Ambiente.Enumerador.Movimento.Telas.Telas_Movimento.SAIDA_ESPECIFICA
        Me._Controlador_Movimento = New S9_Classes.Classe_Movimento_Saida_Tela_Saida_Especial(False, Me._Tipo_Tela)
        ' Runs as soon as the controller exists, before the screen is loaded or the header is
        ' added.
        Me._Controlador_Movimento.Nova_Linha()

    End Sub

#Region " Verifica Swtich "

    ''' <summary>
    ''' Starts False, so the first Loaded event adds the header and later ones skip it.
    ''' </summary>
    Private _Cabecalho_Adicionado As Boolean

    ''' <summary>
    ''' WPF raises Loaded again each time the screen re-enters the visual tree; the header control
    ''' is added only on the first run.
    ''' </summary>
    Private Sub Tela_Movimento_Layout_Saida_Especial_Loaded(sender As Object, e As Windows.RoutedEventArgs) Handles Me.Loaded
        If Me._Cabecalho_Adicionado Then Return
        Me._Cabecalho_Adicionado = True
        Me.Grid_Container_Cabecalho.Children.Add(New UC_Movimento_Layout_Especial_Cabecalho_Prod_Serv)
    End Sub

#End Region

    Public Sub Boleto_Laser() Implements ITela_Movimento.Boleto_Laser
    End Sub

    ''' <summary>
    ''' The body is empty, so every argument, including the containers and controller passed in, is
    ''' ignored.
    ''' </summary>
    Public Sub Buscar_Movimento(ByVal Container_Raiz As System.Windows.Controls.Grid, _
            ByVal Container_Desabilitar As System.Windows.Controls.Grid, ByVal Retorno_Foco As System.Windows.Controls.Control, _
            ByVal Controlador As S9_Classes.Classe_Movimento, ByVal Exibir_Grid_Prod_Serv As Boolean, Optional ByVal Permite_Salvar_Filtros As Boolean = True) Implements ITela_Movimento.Buscar_Movimento

    End Sub

    Public Sub Carne() Implements ITela_Movimento.Carne
    End Sub

    Public Sub Carne_Codigo_Barras() Implements ITela_Movimento.Carne_Codigo_Barras
    End Sub

    Public Sub Chama_Tela_Configuracoes(ByVal Container_Raiz As System.Windows.Controls.Grid, ByVal Container_Desabilitar As System.Windows.Controls.Grid) Implements ITela_Movimento.Chama_Tela_Configuracoes
    End Sub

    Public Sub Enviar_Email() Implements ITela_Movimento.Enviar_Email
    End Sub

    Public Sub Enviar_NFCe() Implements ITela_Movimento.Enviar_NFCe
    End Sub

    Public Sub Enviar_NFe() Implements ITela_Movimento.Enviar_NFe
    End Sub

    Public Sub Enviar_SAT() Implements ITela_Movimento.Enviar_SAT
    End Sub

    Public Sub Enviar_Ticket_PDF_Email() Implements ITela_Movimento.Enviar_Ticket_PDF_Email
    End Sub

    Public Sub Fatura() Implements ITela_Movimento.Fatura
    End Sub

    Public Sub Folha_Despacho() Implements ITela_Movimento.Folha_Despacho
    End Sub

    ''' <summary>
    ''' The getter has no Return, so callers receive Nothing instead of a grid.
    ''' </summary>
    Public ReadOnly Property Grid_Em_Si As System.Windows.Controls.Grid Implements ITela_Movimento.Grid_Em_Si
        Get

        End Get
    End Property

    ''' <summary>
    ''' Like Grid_Em_Si, this returns Nothing.
    ''' </summary>
    Public ReadOnly Property Grid_Raiz As System.Windows.Controls.Grid Implements ITela_Movimento.Grid_Raiz
        Get

        End Get
    End Property

    Public Sub Limpar() Implements ITela_Movimento.Limpar
    End Sub

    Public Sub Mover_Foco_Proximo() Implements ITela_Movimento.Mover_Foco_Proximo
    End Sub

    ''' <summary>
    ''' Returns Nothing, so callers reading e-mail permissions here get no object.
    ''' </summary>
    Public ReadOnly Property Permissoes_Email As S9_Classes.Permissoes_Email Implements ITela_Movimento.Permissoes_Email
        Get

        End Get
    End Property

    ''' <summary>
    ''' A Boolean getter without Return yields False.
    ''' </summary>
    Public ReadOnly Property Permite_Alterar_Caixa_Padrao As Boolean Implements ITela_Movimento.Permite_Alterar_Caixa_Padrao
        Get

        End Get
    End Property

    ''' <summary>
    ''' A function without Return yields False, so callers asking whether a search is allowed get
    ''' False.
    ''' </summary>
    Public Function Permite_Busca() As Boolean Implements ITela_Movimento.Permite_Busca

    End Function

    ''' <summary>
    ''' Ordem is ignored; nothing is selected.
    ''' </summary>
    Public Sub Selecionar(ByVal Ordem As Integer) Implements ITela_Movimento.Selecionar

    End Sub

    ''' <summary>
    ''' Returns the enum's zero value, since no member is returned explicitly.
    ''' </summary>
    Public ReadOnly Property Tela_Enum As S9_Ambiente.Enumerador.Tela_Origem_Logs Implements ITela_Movimento.Tela_Enum
        Get

        End Get
    End Property

    ''' <summary>
    ''' Ticket and the Trocar_* commands that follow return immediately without touching the
    ''' controller.
    ''' </summary>
    Public Sub Ticket() Implements ITela_Movimento.Ticket
    End Sub

    Public Sub Trocar_Cliente() Implements ITela_Movimento.Trocar_Cliente
    End Sub

    Public Sub Trocar_Comissionado() Implements ITela_Movimento.Trocar_Comissionado
    End Sub

    Public Sub Trocar_Modelo_Nota() Implements ITela_Movimento.Trocar_Modelo_Nota
    End Sub

    Public Sub Trocar_Observacoes() Implements ITela_Movimento.Trocar_Observacoes
    End Sub

    Public Sub Trocar_Operacao() Implements ITela_Movimento.Trocar_Operacao
    End Sub

    Public Sub Trocar_Presencial() Implements ITela_Movimento.Trocar_Presencial
    End Sub

    Public Sub Trocar_Tabela() Implements ITela_Movimento.Trocar_Tabela
    End Sub

    Public Sub Trocar_Vendedor1() Implements ITela_Movimento.Trocar_Vendedor1
    End Sub

    Public Sub Trocar_Vendedor2() Implements ITela_Movimento.Trocar_Vendedor2
    End Sub

End Class
