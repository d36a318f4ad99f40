' Direct-debit notice group for forage analyses; all behaviour comes from
' Grp_BaseAvisPrelevementAuto, which gets the services and year unchanged.
Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_AvisPrelevementAuto_AnalyseFourrage
        Inherits Grp_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, annee)
        End Sub

        ''' <summary>
        ''' Model code and title are the only overrides that set this notice apart from its sibling
        ''' groups.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20106
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Avis de prélèvement - Analyses fourrage"
            End Get
        End Property

    End Class

End Namespace
