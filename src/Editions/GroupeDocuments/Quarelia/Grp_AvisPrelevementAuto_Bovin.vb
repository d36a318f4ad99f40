' Direct-debit notice group for cattle, passing services and year untouched to
' Grp_BaseAvisPrelevementAuto, which does all the work.
Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_AvisPrelevementAuto_Bovin
        Inherits Grp_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As GallaTor.Objets.References.Annee)
            MyBase.New(services, annee)
        End Sub

        ''' <summary>
        ''' Fixed model code; together with the title it is the whole difference from the sibling
        ''' notice groups.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 20104
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Avis de prélèvement - Bovins"
            End Get
        End Property

    End Class

End Namespace
