' Declares the document group for joining automatic direct debit, keyed to a year. The constructor
' registers three documents, one copy each, in the order they are added. The overridden properties
' give the group's model code, title, document type, year range, reprint flag, list visibility and
' organisation code. The services provider goes only to the documents; the base receives just the
' year.
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_AdhesionPrelAuto
        Inherits GrpBaseTiers

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(annee)
            Using Doc As New Doc_AdhesionPrelevementAuto(services, 1)
                AddDocument(Doc)
            End Using
            Using Doc As New Doc_DemandeAutorisationPrelevementAuto_Tiers(services, 1)
                AddDocument(Doc)
            End Using
            Using Doc As New Doc_Info_AdhesionPrelevementAuto(services, 1)
                AddDocument(Doc)
            End Using
        End Sub

        ''' <summary>
        ''' Fixed model code of this group; the amendment group next to it returns a different one.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 29105
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ch. Reg. - Adhesion Prélèvement Automatique"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As Facturation.Editions.TypeDocEdit
            Get
                Return Facturation.Editions.TypeDocEdit.AdhesionPrelAutoChrQuarelia
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' The group applies only to the years returned for this fixed range.
                Return Annee.GetAnnees(2010, 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The group is kept out of lists while still allowing reprints.
        ''' </summary>
        Public Overrides ReadOnly Property ShowInList() As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

    End Class

End Namespace
