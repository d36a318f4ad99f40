' Receipt group for sheep growth recording; only CodeModele and Titre are overridden on
' Grp_BaseRecu.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_ControleCroissanceOvins
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Unlike the non-receipt groups, the base constructor takes services as well as the
            ' year, and no AddDocument call follows.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 21107
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Contrôle de croissance Ovins"
            End Get
        End Property

    End Class

End Namespace
