' Print group for the Quarelia pig manufacturer order form, the only group in this folder built on
' GrpBaseCommande. Its constructor adds the one order-form document with the year. The properties
' return constant metadata: type BonCommande, years 2009–2013, the breeding-service owner and
' ShowInList False.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_PorcinBonCommandeChevillot
        Inherits GrpBaseCommande

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' The year is passed both to the base class and to the order form.
            Using c As New Doc_BonCommandePorcsChevillot(services , 1 , annee)
                Me.AddDocument(c)
            End Using
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 22201
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Porcs - Bon de commande fabricant - Chevillot"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' BonCommande, a type that no other group in this folder uses.
                Return Editions.TypeDocEdit.BonCommande
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                Return Annee.GetAnnees(2009 , 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList() As Boolean
            Get
                ' False, as for the Facture groups in this folder.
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
