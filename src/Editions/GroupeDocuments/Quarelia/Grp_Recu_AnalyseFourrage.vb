' Receipt group for forage analyses; apart from its model code and title, all behaviour comes from
' Grp_BaseRecu.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_AnalyseFourrage
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Passes services as well as the year to the base, and adds no document itself.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20107
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Analyses fourrage"
            End Get
        End Property

    End Class

End Namespace
