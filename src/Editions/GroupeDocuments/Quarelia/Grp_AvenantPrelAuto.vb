' Declares the group for an amendment to automatic direct-debit membership, built on
' GrpBaseAdhesionPrelAuto and keyed to a year. The constructor registers three documents in order,
' one copy each, and the authorization request receives an extra True argument. It returns the
' same document type and year range as the membership group, but its own model code and title.
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_AvenantPrelAuto
        Inherits GrpBaseAdhesionPrelAuto

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(annee)
            Using Doc As New Doc_AvenantPrelevementAuto(services, 1)
                AddDocument(Doc)
            End Using
            ' The authorization request variant receives True as its third argument, unlike the
            ' other two documents.
            Using Doc As New Doc_DemandeAutorisationPrelevementAuto_AdhPrelAuto(services, 1, True)
                AddDocument(Doc)
            End Using
            Using Doc As New Doc_Info_AvenantPrelevementAuto(services, 1)
                AddDocument(Doc)
            End Using
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 29106
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ch. Reg. - Avenant à l'adhesion Prélèvement Automatique"
            End Get
        End Property

        ''' <summary>
        ''' The document type is shared with the membership group, so the two are told apart by
        ''' model code and title only.
        ''' </summary>
        Public Overrides ReadOnly Property TypeDocument() As Editions.TypeDocEdit
            Get
                Return Facturation.Editions.TypeDocEdit.AdhesionPrelAutoChrQuarelia
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                Return Annee.GetAnnees(2010, 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Hidden from lists, but reprints are allowed.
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
