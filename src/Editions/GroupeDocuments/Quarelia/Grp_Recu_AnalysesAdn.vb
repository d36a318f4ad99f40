' Receipt group for DNA analyses, differing from the other Grp_BaseRecu subclasses only in the
' constant code and title it returns.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_AnalysesAdn
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Everything else is left to Grp_BaseRecu, which receives services too.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20201
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Analyses A.D.N"
            End Get
        End Property

    End Class

End Namespace
