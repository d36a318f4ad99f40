' Abstract base for Quarelia automatic-debit notice groups. Its constructor always adds one notice
' document. It fixes the years, re-edition, listing, owner and the AvisPrelevement type, but
' overrides neither CodeModele nor Titre.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    ' ReSharper disable once UnusedMember.Global
    Friend MustInherit Class Grp_Cotisation_BaseAvisPrelevementAuto
        Inherits GrpBaseCotisation

        ''' <summary>
        ''' Protected, so only a derived group can build it; the year reaches only the base class.
        ''' </summary>
        Protected Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' Added for every year; the notice document itself gets no year.
            Using c As New Doc_Cotis_AvisPrelevementAuto(services , 1)
                Me.AddDocument(c)
            End Using
        End Sub

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                Return Annee.GetAnnees(2010 , 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList() As Boolean
            Get
                ' False, whereas the contribution-call groups return True.
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme() As String
            Get
                Return Lordaren.Elevage.QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return Editions.TypeDocEdit.AvisPrelevement
            End Get
        End Property

    End Class

End Namespace
