' Abstract base for receipt groups. Its constructor registers a single Doc_Recu built from the
' shared services. Its overrides fix the year span, allow reedition, hide the group from the list,
' and set the Quarelia organisme and the Recu document type. Subclasses still have to supply
' CodeModele and Titre.
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Extensions

Namespace Editions.GroupeDocuments.Quarelia
    Friend MustInherit Class Grp_BaseRecu
        Inherits GrpBaseFacture

        Protected Sub New(services As IServiceProvider, annee As Annee)

            MyBase.New(annee)

            ' Only the year goes to GrpBaseFacture. The services provider feeds this one Doc_Recu,
            ' which Using disposes once AddDocument returns.
            Using doc As New Doc_Recu(services, 1)
                Me.AddDocument(doc)
            End Using
        End Sub

        Public Overrides ReadOnly Property Annees As GallaTor.Objets.References.AnneeCollection
            Get
                Return Annee.GetAnnees(2009, 2013)
            End Get
        End Property


        Public Overrides ReadOnly Property HasReedition As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                Return TypeDocEdit.Recu
            End Get
        End Property
    End Class
End Namespace
