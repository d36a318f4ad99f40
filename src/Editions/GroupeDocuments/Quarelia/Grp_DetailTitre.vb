' Print group for the Quarelia invoice detail that follows a title, built on GrpBaseFacture. Its
' constructor adds the single detail document for any year. The properties return constant
' metadata with type DetailTitre, years 2009–2013 and ShowInList False.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_DetailTitre
        Inherits GrpBaseFacture

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' No year is passed to the detail document; the year given to the constructor stops at
            ' the base class.
            Using c As New Doc_DetailTitre(services , 1)
                Me.AddDocument(c)
            End Using
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 29102
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Detail facture suite titre (usage exclusif du service)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return Editions.TypeDocEdit.DetailTitre
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                Return Annee.GetAnnees(2009 , 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                ' Re-edition is allowed, as in every group in this folder that overrides
                ' HasReedition.
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList() As Boolean
            Get
                ' False, in line with the title marking the group as for the service's own use.
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
