' Receipt group for sheep and goats, a Grp_BaseRecu subclass overriding only CodeModele and Titre.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_OvinCaprin
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' The constructor only forwards services and the year; any setup is left to the base
            ' class.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Differs from 21103, used by the sheep/goat contribution calls, and from 21107 of
                ' the growth receipt.
                Return 21101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Ovins/Caprins"
            End Get
        End Property

    End Class

End Namespace
