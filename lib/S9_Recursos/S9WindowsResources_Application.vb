''' <summary>
''' Propriedade anexada Icone_Linha_Controle_Altura: num ContentControl de uma linha de controles, põe o
''' ícone da linha, o modelo de recurso "Icone_&lt;nome&gt;" (ex.: Data_Saida → Icone_Data_Saida).
''' </summary>
Public Class S9WindowsResources_Application

    Public Shared ReadOnly Icone_Linha_Controle_AlturaProperty As DependencyProperty =
        DependencyProperty.RegisterAttached("Icone_Linha_Controle_Altura", GetType(String), GetType(S9WindowsResources_Application),
                                            New PropertyMetadata(Nothing, AddressOf Alterou_Icone))

    Public Shared Function GetIcone_Linha_Controle_Altura(Elemento As DependencyObject) As String
        Return CStr(Elemento.GetValue(Icone_Linha_Controle_AlturaProperty))
    End Function

    Public Shared Sub SetIcone_Linha_Controle_Altura(Elemento As DependencyObject, Valor As String)
        Elemento.SetValue(Icone_Linha_Controle_AlturaProperty, Valor)
    End Sub

    Private Shared Sub Alterou_Icone(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Conteudo = TryCast(d, ContentControl)
        If Conteudo Is Nothing Then Exit Sub
        If String.IsNullOrEmpty(CStr(e.NewValue)) Then
            Conteudo.ClearValue(ContentControl.ContentTemplateProperty)
            Exit Sub
        End If
        Conteudo.SetResourceReference(ContentControl.ContentTemplateProperty, "Icone_" & CStr(e.NewValue))
    End Sub

End Class
