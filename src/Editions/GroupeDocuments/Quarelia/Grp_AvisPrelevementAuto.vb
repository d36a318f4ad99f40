' Declares four sealed document groups that differ only in the model code and title they return.
' Three of them inherit Grp_BaseAvisPrelevementAuto, which does the shared work. Its constructor
' registers an avis document followed by its remise document. Its overrides fix the year span,
' allow reedition, keep the group out of the list, and set the Quarelia livestock organisme and
' the AvisPrelevement document type. The fourth group, CotisationOC, takes all of that from
' Grp_Cotisation_BaseAvisPrelevementAuto instead.
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Extensions

Namespace Editions.GroupeDocuments.Quarelia
    Friend NotInheritable Class Grp_AvisPrelevementAuto_Divers
        Inherits Grp_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(services, annee)
        End Sub

        ''' <summary>
        ''' Each concrete group in this file returns its own model code (29104, 21102, 22102,
        ''' 21104), so no two of them share a CodeModele.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 29104
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Avis de prélèvement - Divers"
            End Get
        End Property
    End Class

    Friend NotInheritable Class Grp_AvisPrelevementAuto_OvinCaprin
        Inherits Grp_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(services, annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 21102
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Avis de prélèvement - Ovins/Caprins"
            End Get
        End Property
    End Class

    Friend NotInheritable Class Grp_AvisPrelevementAuto_Porcins
        Inherits Grp_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(services, annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 22102
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Avis de prélèvement - Porcins"
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Unlike the three groups above, this one inherits Grp_Cotisation_BaseAvisPrelevementAuto, so
    ''' none of the documents or settings of Grp_BaseAvisPrelevementAuto apply to it.
    ''' </summary>
    Friend NotInheritable Class Grp_AvisPrelevementAuto_CotisationOC
        Inherits Grp_Cotisation_BaseAvisPrelevementAuto

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(services, annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 21104
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Avis de prélèvement - Cotisation Ovins/Caprins"
            End Get
        End Property
    End Class

    Friend MustInherit Class Grp_BaseAvisPrelevementAuto
        Inherits GrpBaseFacture

        ''' <summary>
        ''' Only the year reaches GrpBaseFacture, while the services provider is used solely to
        ''' build the two documents registered below.
        ''' </summary>
        Protected Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(annee)

            ' Both documents receive the same services and the argument 1, and the avis is added
            ' before the remise. Using disposes each document as soon as AddDocument returns.
            Using doc = New Doc_AvisPrelevementAuto(services, 1)
                Me.AddDocument(doc)
            End Using

            Using doc = New Doc_AvisPrelevementAuto_Remise(services, 1)
                Me.AddDocument(doc)
            End Using
        End Sub

        Public Overrides ReadOnly Property Annees As GallaTor.Objets.References.AnneeCollection
            Get
                ' These are the same bounds as in Grp_BaseRecu and Grp_CotisationBovine. Changing
                ' them here leaves those classes unchanged.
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
                ' False keeps every group built on this base out of the list, unlike
                ' Grp_CotisationBovine, which returns True.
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
                Return TypeDocEdit.AvisPrelevement
            End Get
        End Property
    End Class
End Namespace
