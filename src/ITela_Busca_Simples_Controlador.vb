' Declares the contract of a screen that exposes its data controller, typed as a searchable
' controller of a bindable entity.
Imports System.ComponentModel
Imports JaltaRio_Classe_Dados
Imports S9_Classe_Dados

Public Interface ITela_Busca_Simples_Controlador(Of Classe_Dados As {S9Classe_Dados(Of Entidade), IClasse_Dados_Busca_Simples},
                                                   Entidade As {BindableBase, INotifyPropertyChanged, New})

    Property Controlador As Classe_Dados

End Interface
