' Receipt group for pigs; Grp_BaseRecu supplies everything except the constant code and title.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_Porcins
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Services and the year are passed through unchanged, with no document added here.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Each receipt subclass in this folder returns its own value; this one belongs to
                ' the pig receipt.
                Return 22101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Porcins"
            End Get
        End Property

    End Class

End Namespace
