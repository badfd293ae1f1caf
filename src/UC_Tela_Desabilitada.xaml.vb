' A user control that holds a string Tipo_Tela dependency property, which defaults to empty and
' makes the control re-render when it changes.
Imports System.Windows
Imports System.Windows.Controls

Public Class DisabledScreen

	Public Shared Tipo_TelaProperty As DependencyProperty = _
	 DependencyProperty.Register("Tipo_Tela", GetType(String), _
	 GetType(DisabledScreen), New FrameworkPropertyMetadata("", FrameworkPropertyMetadataOptions.AffectsRender))

	Public Property Tipo_Tela As String
		Get
			Return GetValue(Tipo_TelaProperty)

		End Get
		Set(value As String)
			SetValue(Tipo_TelaProperty, value)
		End Set
	End Property

End Class
