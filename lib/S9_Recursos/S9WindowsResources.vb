''' <summary>
''' Recursos visuais por tela, lidos por binding (Source={x:Static S9WindowsResources.Tela}, Path=Propriedades_Extras.X).
''' Os valores vêm do dicionário de modelos da área de trabalho, pela chave de mesmo nome da propriedade.
''' </summary>
Public Class S9WindowsResources

    Private Const Dicionario_Area_Trabalho As String = "/S9_Recursos;component/Themes/Templates/JaltaRioControls.WorkSpace.Resources.Templates.xaml"

    Private Shared _Tela_Conta_Caderno_Lancamento As S9WindowsResources

    ''' <summary>Os recursos da tela de lançamento de contas/caderno.</summary>
    Public Shared ReadOnly Property Tela_Conta_Caderno_Lancamento As S9WindowsResources
        Get
            If _Tela_Conta_Caderno_Lancamento Is Nothing Then _Tela_Conta_Caderno_Lancamento = New S9WindowsResources(Dicionario_Area_Trabalho)
            Return _Tela_Conta_Caderno_Lancamento
        End Get
    End Property

    Private ReadOnly _Caminho As String
    Private _Propriedades_Extras As Propriedades_Extras

    Public Sub New(Caminho_Dicionario As String)
        _Caminho = Caminho_Dicionario
    End Sub

    ''' <summary>Estilos, cores e tamanhos da tela (carregados na primeira leitura).</summary>
    Public ReadOnly Property Propriedades_Extras As Propriedades_Extras
        Get
            If _Propriedades_Extras Is Nothing Then
                Dim Dicionario = DirectCast(Application.LoadComponent(New Uri(_Caminho, UriKind.Relative)), ResourceDictionary)
                _Propriedades_Extras = New Propriedades_Extras(Dicionario)
            End If
            Return _Propriedades_Extras
        End Get
    End Property

End Class
