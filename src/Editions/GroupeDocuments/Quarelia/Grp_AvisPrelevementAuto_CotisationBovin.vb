' Direct-debit notice group for cattle contributions. Unlike the other notice groups here, it
' derives from Grp_Cotisation_BaseAvisPrelevementAuto.
Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_AvisPrelevementAuto_CotisationBovin
        Inherits Grp_Cotisation_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, annee)
        End Sub

        ''' <summary>
        ''' Fixed model code; the title below is the group's only other override.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20105
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Avis de prélèvement - Cotisation Bovins"
            End Get
        End Property

    End Class

End Namespace
