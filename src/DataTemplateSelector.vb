' Two WPF template selectors decide how each item of a bound list or tree is drawn by returning
' one of several templates that the view assigns to their properties. WPF calls SelectTemplate for
' each item. The first selector keys on the Cabecalho flag of Permissao items. The second keys on
' the ID, Pasta flag and Template text of Funcionarios_Conf items. Each returns Nothing when the
' item is of another type or matches no rule, so the templates must be set before the control
' binds its items.
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Controls

Imports S9_Classes
Imports S9_Classe_Dados

''' <summary>
''' Draws Permissao items with Cabecalho True using a hierarchical template, which can show child
''' items, and all other Permissao items using the flat template.
''' </summary>
Public Class DataTemplateSelector_Permissoes_Cabecalho
    Inherits DataTemplateSelector

#Region "Template precisa selecionar um local"
    ''' <summary>
    ''' Left as Nothing if the view never sets it, and then SelectTemplate returns Nothing for
    ''' header items.
    ''' </summary>
    Private _Estilo_Cabecalho As HierarchicalDataTemplate
    Public Property Estilo_Cabecalho() As HierarchicalDataTemplate
        Get
            Return (_Estilo_Cabecalho)
        End Get
        Set(ByVal Value As HierarchicalDataTemplate)
            _Estilo_Cabecalho = Value
        End Set
    End Property

    Private _Estilo_Normal As DataTemplate
    Public Property Estilo_Normal() As DataTemplate
        Get
            Return (_Estilo_Normal)
        End Get
        Set(ByVal Value As DataTemplate)
            _Estilo_Normal = Value
        End Set
    End Property
#End Region

    Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
        ' Items of any other type, and Nothing, skip this block and get Nothing.
        If TypeOf (item) Is Permissao Then
            Dim Item_Pasta As Permissao = item
            If Item_Pasta.Cabecalho = True Then
                Return Estilo_Cabecalho
            Else
                Return Estilo_Normal
            End If
        End If
        Return Nothing
    End Function

End Class


''' <summary>
''' Chooses an editor template per Funcionarios_Conf setting, so each entry gets the input control
''' matching its kind.
''' </summary>
Public Class DataTemplateSelector_Permissoes
    Inherits DataTemplateSelector

#Region "Template precisa selecionar um local"
    Private _Estilo_Pasta As HierarchicalDataTemplate
    Public Property Estilo_Pasta() As HierarchicalDataTemplate
        Get
            Return (_Estilo_Pasta)
        End Get
        Set(ByVal Value As HierarchicalDataTemplate)
            _Estilo_Pasta = Value
        End Set
    End Property

    Private _Estilo_Checkbox As DataTemplate
    Public Property Estilo_Checkbox() As DataTemplate
        Get
            Return (_Estilo_Checkbox)
        End Get
        Set(ByVal Value As DataTemplate)
            _Estilo_Checkbox = Value
        End Set
    End Property

	Private _Estilo_Numerico_2_2 As DataTemplate
	Public Property Estilo_Numerico_2_2() As DataTemplate
		Get
			Return (_Estilo_Numerico_2_2)
		End Get
		Set(ByVal Value As DataTemplate)
			_Estilo_Numerico_2_2 = Value
		End Set
	End Property

	Private _Estilo_Combobox As DataTemplate
    Public Property Estilo_Combobox() As DataTemplate
        Get
            Return (_Estilo_Combobox)
        End Get
        Set(ByVal Value As DataTemplate)
            _Estilo_Combobox = Value
        End Set
    End Property

    Private _Estilo_Textbox As DataTemplate
    Public Property Estilo_Textbox() As DataTemplate
        Get
            Return (_Estilo_Textbox)
        End Get
        Set(ByVal Value As DataTemplate)
            _Estilo_Textbox = Value
        End Set
    End Property

	Private _Estilo_Numerico_2_0 As DataTemplate
	Public Property Estilo_Numerico_2_0() As DataTemplate
		Get
			Return (_Estilo_Numerico_2_0)
		End Get
		Set(ByVal Value As DataTemplate)
			_Estilo_Numerico_2_0 = Value
		End Set
	End Property

	Private _Estilo_Custom_1 As DataTemplate
	Public Property Estilo_Custom_1() As DataTemplate
		Get
			Return (_Estilo_Custom_1)
		End Get
		Set(ByVal Value As DataTemplate)
			_Estilo_Custom_1 = Value
		End Set
	End Property

#End Region

	Public Overrides Function SelectTemplate(ByVal item As Object, ByVal container As DependencyObject) As DataTemplate
        If TypeOf (item) Is Funcionarios_Conf Then
            Dim Item_Pasta As Funcionarios_Conf = item
            ' Checked before Pasta and Template, so this one ID always gets Estilo_Custom_1
            ' whatever its other fields hold.
            If Item_Pasta.ID = "FIN_LANCAMENTOS_BANCARIOS_BLOQUEAR_LANCAMENTOS_ANTERIORES" Then
                Return Estilo_Custom_1
            End If
            ' Pasta rows use the hierarchical template, and their Template text is ignored.
            If Item_Pasta.Pasta = True Then
                Return Estilo_Pasta
            Else
                ' A Template value not listed here leaves the Select without a match and reaches
                ' Return Nothing below.
                Select Case Item_Pasta.Template
                    Case "TEXTBOX"
                        Return Estilo_Textbox
                    Case "COMBOBOX"
                        Return Estilo_Combobox
					Case "NUMERICO_2_0"
						Return Estilo_Numerico_2_0
					Case "NUMERICO_2_2"
						Return Estilo_Numerico_2_2
					' An empty Template is treated the same as "CHECKBOX", making the checkbox the
					' default editor.
					Case "CHECKBOX", ""
						Return Estilo_Checkbox
				End Select
            End If

        End If
        ' Reached for items of other types and for unmatched Template values.
        Return Nothing
    End Function

End Class
