Imports GallaTor.Data
Imports Microsoft.Data.SqlClient

Namespace Objets

    Public Class CdeArticleEventArgs
        Inherits EventArgs

        Public Sub New(article As CdeArticle)
            Me.Article = article
        End Sub

        Public ReadOnly Property Article As CdeArticle

    End Class

End Namespace

Namespace Objets.ModeleCommande

    ''' <summary>
    ''' An order form (table BON_COMMANDE): its unique id and the model class that handles the
    ''' orders entered on it.
    ''' </summary>
    Public NotInheritable Class BonCommande

        Private Sub New(row As DataRow)
            UniqueId = row.GetString("UniqueId")
            NomClasse = row.GetString("NomClasse")
        End Sub

        Public ReadOnly Property UniqueId As String
        Public ReadOnly Property NomClasse As String

        Public Shared Function Load(idBonCommande As Integer) As BonCommande
            Dim row As DataRow = LireLigne("SELECT * FROM BON_COMMANDE WHERE IdBonCommande = @Id", New SqlParameter("@Id", idBonCommande))
            Return If(row Is Nothing, Nothing, New BonCommande(row))
        End Function

    End Class

    ''' <summary>
    ''' The rules of an order form of the breeding service: articles computed from the others,
    ''' checks before saving, and the notice and receipt editions of the resulting invoice.
    ''' </summary>
    Public MustInherit Class ElevageQuareliaBonCommande

        ''' <summary>
        ''' An article was recomputed and its line must be shown again.
        ''' </summary>
        Public Event RequireArticleMaj As EventHandler(Of CdeArticleEventArgs)

        ''' <summary>
        ''' The whole order was recomputed and must be shown again.
        ''' </summary>
        Public Event RequireGlobalMaj As EventHandler

        Private ReadOnly _Bon As BonCommande

        Protected Sub New(bon As BonCommande)
            ArgumentNullException.ThrowIfNull(bon)
            _Bon = bon
        End Sub

        ''' <summary>
        ''' The model of the order form, created from the class that the form names.
        ''' </summary>
        Public Shared Function NewInstance(bon As BonCommande) As ElevageQuareliaBonCommande
            ArgumentNullException.ThrowIfNull(bon)
            Return CType(Activator.CreateInstance(GetType(ElevageQuareliaBonCommande).Assembly.GetType(bon.NomClasse, True), bon), ElevageQuareliaBonCommande)
        End Function

        Public ReadOnly Property UniqueId As String
            Get
                Return _Bon.UniqueId
            End Get
        End Property

        Protected MustOverride Sub InternalMajArticleSpecifique(cde As Commande)

        Protected MustOverride Function LoadAvisPrelevement(fact As Facture) As Type

        Protected MustOverride Function LoadRecu(fact As Facture) As Type

        ''' <summary>
        ''' Recomputes the articles that the form computes, after the others changed.
        ''' </summary>
        Public Sub MajArticles(cde As Commande)
            InternalMajArticleSpecifique(cde)
        End Sub

        ''' <summary>
        ''' Whether the order may be saved; forms add their own checks in front of this one.
        ''' </summary>
        Public Overridable Function ValidateCommande(cde As Commande) As Boolean
            ArgumentNullException.ThrowIfNull(cde)
            Return True
        End Function

        Public Function EditionAvisPrelevement(fact As Facture) As Type
            Return LoadAvisPrelevement(fact)
        End Function

        Public Function EditionRecu(fact As Facture) As Type
            Return LoadRecu(fact)
        End Function

        Protected Sub OnRequireArticleMaj(e As CdeArticleEventArgs)
            RaiseEvent RequireArticleMaj(Me, e)
        End Sub

        Protected Sub OnRequireGlobalMaj(e As EventArgs)
            RaiseEvent RequireGlobalMaj(Me, e)
        End Sub

    End Class

End Namespace
