' Receipt group for cattle, defined entirely by Grp_BaseRecu apart from a fixed model code and
' title.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_Bovin
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Services and year are forwarded unchanged; this constructor adds no document of its
            ' own.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20103
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Bovins"
            End Get
        End Property

    End Class

End Namespace
