Imports GallaTor.Objets.References
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments

    ''' <summary>
    ''' A set of documents printed together for each entity of an edition, in the order they were
    ''' added, with the metadata of the edition it stands for.
    ''' </summary>
    Public MustInherit Class FacturationBaseGroupeDocument(Of T As Class)
        Inherits GallaTor.Objets.Editions.BaseGroupeDocument(Of T)

        Private ReadOnly _Documents As New List(Of LordarenWordDocument(Of T))

        ''' <exception cref="ArgumentNullException">Si l'année est Nothing.</exception>
        Protected Sub New(annee As Annee)
            ArgumentNullException.ThrowIfNull(annee)
            Me.Annee = annee
        End Sub

        Public ReadOnly Property Annee As Annee

        Public ReadOnly Property Documents As IReadOnlyList(Of LordarenWordDocument(Of T))
            Get
                Return _Documents
            End Get
        End Property

        ''' <summary>
        ''' Adds a document to the set. The set keeps the instance, which opens its template again
        ''' when the edition runs, so it may be disposed once added.
        ''' </summary>
        Protected Sub AddDocument(document As LordarenWordDocument(Of T))
            ArgumentNullException.ThrowIfNull(document)
            _Documents.Add(document)
        End Sub

        Public MustOverride ReadOnly Property CodeModele As Integer
        Public MustOverride ReadOnly Property Titre As String
        Public MustOverride ReadOnly Property TypeDocument As TypeDocEdit
        Public MustOverride ReadOnly Property Annees As AnneeCollection
        Public MustOverride ReadOnly Property HasReedition As Boolean
        Public MustOverride ReadOnly Property ShowInList As Boolean
        Public MustOverride ReadOnly Property CodeOrganisme As String

    End Class

    Public MustInherit Class GrpBaseFacture
        Inherits FacturationBaseGroupeDocument(Of Facture)

        Protected Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

    End Class

    Public MustInherit Class GrpBaseCotisation
        Inherits FacturationBaseGroupeDocument(Of Cotisation)

        Protected Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

    End Class

    Public MustInherit Class GrpBaseTiers
        Inherits FacturationBaseGroupeDocument(Of Lordaren.InterServices.Objets.Tiers)

        Protected Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

    End Class

    Public MustInherit Class GrpBaseCommande
        Inherits FacturationBaseGroupeDocument(Of Commande)

        Protected Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

    End Class

    Public MustInherit Class GrpBaseAdhesionPrelAuto
        Inherits FacturationBaseGroupeDocument(Of AdhesionPrelAuto)

        Protected Sub New(annee As Annee)
            MyBase.New(annee)
        End Sub

    End Class

End Namespace
