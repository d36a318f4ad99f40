' Print group for the Quarelia cheque-return letter, built on GrpBaseFacture instead of the
' contribution base. The constructor adds the one letter whatever the year. The properties give
' constant metadata: model code, title, the LettreRenvoiCheque type, years 2009–2013, the
' breeding-service owner and ShowInList False.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_CourrierRenvoiCheque
        Inherits GrpBaseFacture

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            MyBase.New(annee)
            ' The letter receives no year, so the constructor's year only reaches GrpBaseFacture.
            Using c As New Doc_Lettre_Renvoi_Cheque(services , 1)
                Me.AddDocument(c)
            End Using
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                Return 29103
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Ch. Reg. - Courrier Renvoi Chèque"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument() As TypeDocEdit
            Get
                Return Editions.TypeDocEdit.LettreRenvoiCheque
            End Get
        End Property

        Public Overrides ReadOnly Property Annees() As AnneeCollection
            Get
                ' Starts at 2009 like the title-detail group and runs to 2013, one year past
                ' Grp_LettreAbandonCvo.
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
