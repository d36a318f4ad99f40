' Receipt group for milk recording, a Grp_BaseRecu subclass that only supplies its own model code
' and title.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_ControleLaitier
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Both arguments go straight to Grp_BaseRecu; nothing else happens here.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Each receipt subclass has its own code, e.g. 24101 here against 24102 for the
                ' milking-machine receipt.
                Return 24101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Contrôle Laitier"
            End Get
        End Property

    End Class

End Namespace
