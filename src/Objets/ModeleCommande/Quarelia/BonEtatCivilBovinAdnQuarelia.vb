' Order form with no article adjustment or extra validation; its edition types are
' AvisPrelevementAutoAnalysesAdn and RecuAnalysesAdn.
Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonEtatCivilBovinAdnQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        ''' <summary>
        ''' No article is adjusted for this form.
        ''' </summary>
        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

        End Sub

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' The invoice argument is not used; every invoice gets the same edition type.
        ''' </summary>
        Protected Overrides Function LoadAvisPrelevement(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoAnalysesAdn)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuAnalysesAdn)

        End Function

#End Region

    End Class

End Namespace
