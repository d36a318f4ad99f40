' Direct-debit notice group for sheep growth monitoring; the constructor forwards everything to
' Grp_BaseAvisPrelevementAuto.
Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_AvisPrelevementAuto_ControleCroissanceOvins
        Inherits Grp_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, annee)
        End Sub

        ''' <summary>
        ''' Only the model code and title are overridden here; every other behaviour is the base
        ''' notice group's.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 21106
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Avis de prélèvement - Contrôle de croissance Ovins"
            End Get
        End Property

    End Class

End Namespace
