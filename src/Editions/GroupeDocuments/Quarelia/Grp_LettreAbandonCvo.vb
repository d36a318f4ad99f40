' Print group for the Quarelia information letter about the CVO transfer to ATM, built on
' GrpBaseFacture. The constructor adds two documents: the letter, then a contribution call for the
' transferred debt, both tied to the year. The properties return constant metadata, with years
' 2009–2012 and ShowInList False.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_LettreAbandonCvo
        Inherits GrpBaseFacture

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' Unlike the single-document Facture groups, both documents here receive the year.
            Using c As New Doc_LettreAbandonCvo(services , 1 , annee)
                Me.AddDocument(c)
            End Using
            Using c As New Doc_AppelCotisationTransfertDetteCvoQuarelia(services , 1 , annee)
                Me.AddDocument(c)
            End Using
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 29107
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Lettre d'information - Transfert C.V.O à l'A.T.M"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                ' Has its own TypeDocEdit value, although the group also prints a contribution
                ' call.
                Return Editions.TypeDocEdit.LettreInfo_AbandonCvo
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' Ends a year earlier than the cheque-return and title-detail groups.
                Return Annee.GetAnnees(2009 , 2012)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition() As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList() As Boolean
            Get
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
