' User control that hosts a fiscal menu inside the tax-class search screen. It implements
' ITela_Pai_Menu_Fiscal by finding the enclosing Tela_Busca_Simples in the visual tree and
' forwarding its menu and grids. On load, it places one Menu_Fiscal_Conteudo, built with this
' control as its parent, into Grid_Host.
Imports System.Windows
Imports JaltaRioControls
Imports S9_Funcoes
Imports S9_Classe_Dados
Imports S9_Classes
Imports JaltaRio_Funcoes
Public Class UC_Classes_Impostos_Busca_Menu_Fiscal
    Implements ITela_Pai_Menu_Fiscal

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Menu Fiscal"

    ''' <summary>
    ''' Caches the enclosing search screen once it has been found; it stays Nothing until a lookup
    ''' succeeds.
    ''' </summary>
    Private _Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)

    Public ReadOnly Property Menu_Fiscal As Menu_Fiscal_Conteudo Implements ITela_Pai_Menu_Fiscal.Menu_Fiscal
        Get
            ' A Static local is initialized only once per instance, so every read returns the same
            ' Menu_Fiscal_Conteudo for this control.
            Static _Menu_Fiscal As Menu_Fiscal_Conteudo = New Menu_Fiscal_Conteudo(Me)
            Return _Menu_Fiscal
        End Get
    End Property

    Public ReadOnly Property Menu_Principal As JaltaRioControls.JaltaRioMenu_Principal Implements ITela_Pai_Menu_Fiscal.Menu_Principal
        Get
            ' This goes through Tela_Pai; if no enclosing search screen is found, the access fails
            ' with a NullReferenceException, as do Tela_Em_Si and Tela_Raiz.
            Return Me.Tela_Pai.Menu_Pai
        End Get
    End Property

    Public ReadOnly Property Tela_Em_Si As System.Windows.Controls.Grid Implements ITela_Pai_Menu_Fiscal.Tela_Em_Si
        Get
            Return Me.Tela_Pai.Tela_Em_Si
        End Get
    End Property

    Public ReadOnly Property Tela_Raiz As System.Windows.Controls.Grid Implements ITela_Pai_Menu_Fiscal.Tela_Raiz
        Get
            Return Me.Tela_Pai.Tela_Raiz
        End Get
    End Property

    Public ReadOnly Property Tela_Pai As Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos)
        Get
            ' The visual parent only exists once the control is in the tree. A failed lookup
            ' leaves the field Nothing, and the search is repeated on the next access.
            If _Tela_Pai Is Nothing Then _Tela_Pai = Arvore_Visual.Localiza_Visual_Parent(Of Tela_Busca_Simples(Of S9DbContext, Classe_Imposto, Classe_Imposto, Classe_Classe_Imposto, Tela_Classes_Impostos))(Me, Nothing)
            Return Me._Tela_Pai
        End Get
    End Property

    Private Sub UC_Classes_Impostos_Busca_Menu_Fiscal_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Loaded can fire more than once. The Contains check keeps the same menu from being added
        ' to Grid_Host twice, which would fail because it already has a parent.
        If Not Me.Grid_Host.Children.Contains(Me.Menu_Fiscal) Then Me.Grid_Host.Children.Add(Me.Menu_Fiscal)
    End Sub
#End Region

End Class
