' Receipt group for meat performance recording, adding only a model code and title to
' Grp_BaseRecu.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_ControlePerfViande
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Services and the year both pass to the base; the GrpBaseFacture and
            ' GrpBaseCotisation groups get only the year.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 25101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Contrôle Perf. Viande"
            End Get
        End Property

    End Class

End Namespace
