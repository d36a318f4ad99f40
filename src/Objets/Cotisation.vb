Imports GallaTor.Data
Imports GallaTor.Objets.References
Imports Microsoft.Data.SqlClient

Namespace Objets

    ''' <summary>
    ''' The species a levy is for: ValRef "BO" (bovine) or "OC" (sheep and goats).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Espece

        Public Sub New(valRef As String)
            Me.ValRef = valRef
        End Sub

        Public ReadOnly Property ValRef As String

    End Class

    ''' <summary>
    ''' A kind of annual levy for a campaign (table TYPE_COTISATION).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class TypeCotisation

        Private Sub New(row As DataRow)
            IdTypeCotisation = row.GetInteger("IdTypeCotisation")
            Campagne = New Annee(row.GetInteger("Campagne"))
            Espece = New Espece(row.GetString("CodeEspece"))
            CodeSousTypeCotisation = row.GetString("CodeSousTypeCotisation")
        End Sub

        Public ReadOnly Property IdTypeCotisation As Integer
        Public ReadOnly Property Campagne As Annee
        Public ReadOnly Property Espece As Espece
        Public ReadOnly Property CodeSousTypeCotisation As String

        Public Shared Function Load(idTypeCotisation As Integer) As TypeCotisation
            Dim row As DataRow = LireLigne("SELECT * FROM TYPE_COTISATION WHERE IdTypeCotisation = @Id", New SqlParameter("@Id", idTypeCotisation))
            Return If(row Is Nothing, Nothing, New TypeCotisation(row))
        End Function

    End Class

    ''' <summary>
    ''' The levy details of an invoice (table COTISATION, one row per levy invoice).
    ''' </summary>
    <Serializable>
    Public NotInheritable Class Cotisation

        Private ReadOnly _IdTypeCotisation As Integer
        Private ReadOnly _IdFactureTransfertAtm As Integer

        Private Sub New(row As DataRow)
            IdFacture = row.GetInteger("IdFacture")
            _IdTypeCotisation = row.GetInteger("IdTypeCotisation")
            _IdFactureTransfertAtm = row.GetInteger("IdFactureTransfertAtm")
            For Each article As DataRow In Lire("SELECT ca.*, t.Libelle, t.MontantUnitHT, t.CodeTva, t.TauxTva, t.IdSecteurTva, t.RefTypeSpecial FROM COTISATION_ARTICLE ca JOIN V_TARIF_ARTICLE t ON t.IdTarifArticle = ca.IdTarifArticle WHERE ca.IdFacture = @Id",
                                                New SqlParameter("@Id", IdFacture)).Rows
                ArticlesTous.Add(article.GetString("CodeArticle"), New CotisationArticle(article))
            Next
        End Sub

        ''' <summary>
        ''' Every line of the levy, optional ones included, by article code.
        ''' </summary>
        Public ReadOnly Property ArticlesTous As New Dictionary(Of String, CotisationArticle)

        ''' <summary>
        ''' The levy the CVO debt of this one was transferred to, or Nothing.
        ''' </summary>
        Public ReadOnly Property CotisationTransfertAtm As Cotisation
            Get
                Return If(_IdFactureTransfertAtm = 0, Nothing, Load(_IdFactureTransfertAtm))
            End Get
        End Property

        Private Function TotalSelectionne() As Montant
            Dim total As New Montant
            For Each article As CotisationArticle In ArticlesTous.Values.Where(Function(a) a.Selectionne)
                total.Add(article.Net)
            Next
            Return total
        End Function

        Public ReadOnly Property TotalHT As Decimal
            Get
                Return TotalSelectionne().HT
            End Get
        End Property

        Public ReadOnly Property TotalTtc As Decimal
            Get
                Return TotalSelectionne().Ttc
            End Get
        End Property

        ''' <summary>
        ''' The levy of an invoice, or Nothing when the invoice is not a levy.
        ''' </summary>
        Public Shared Function Load(idFacture As Integer) As Cotisation
            Dim row As DataRow = LireLigne("SELECT * FROM COTISATION WHERE IdFacture = @Id", New SqlParameter("@Id", idFacture))
            Return If(row Is Nothing, Nothing, New Cotisation(row))
        End Function

        Friend ReadOnly Property IdFacture As Integer

        Public ReadOnly Property Facture As Facture
            Get
                Return Facture.Load(IdFacture)
            End Get
        End Property

        Public ReadOnly Property TypeCotisation As TypeCotisation
            Get
                Return TypeCotisation.Load(_IdTypeCotisation)
            End Get
        End Property

        Public ReadOnly Property Annee As Annee
            Get
                Return Facture.Annee
            End Get
        End Property

        Public ReadOnly Property TypeFacture As String
            Get
                Return Facture.TypeFacture
            End Get
        End Property

        Public ReadOnly Property Prestation As Prestation
            Get
                Return Facture.Prestation
            End Get
        End Property

        Public Overrides Function Equals(obj As Object) As Boolean
            Dim autre As Cotisation = TryCast(obj, Cotisation)
            Return autre IsNot Nothing AndAlso autre.IdFacture = IdFacture
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return IdFacture
        End Function

        Public Overrides Function ToString() As String
            Return $"cotisation de la facture {IdFacture}"
        End Function

    End Class

End Namespace
