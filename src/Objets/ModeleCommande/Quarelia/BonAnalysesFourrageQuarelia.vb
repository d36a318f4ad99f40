Namespace Objets.ModeleCommande.Quarelia

    ''' <summary>
    ''' Forage analysis order form. It has no computed articles.
    ''' </summary>
    Public NotInheritable Class BonAnalysesFourrageQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        ''' <summary>
        ''' Hands the existing BonCommande to the ElevageQuareliaBonCommande constructor, and adds
        ''' no setup of its own.
        ''' </summary>
        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        ''' <summary>
        ''' The empty body means that a call with any Commande, even Nothing, leaves the order's
        ''' articles exactly as the base class made them.
        ''' </summary>
        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

        End Sub

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' Forage analysis templates, not the generic Divers ones.
        ''' </summary>
        Protected Overrides Function LoadAvisPrelevement(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            ' The fact argument is never read, so every invoice on this form gets the same notice
            ' type; a System.Type is returned, not a built instance.
            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoAnalyseFourrage)

        End Function

        ''' <summary>
        ''' Also ignores fact: all invoices share RecuAnalyseFourrage, unlike the sheep, pig and
        ''' bovine forms, which return RecuDivers.
        ''' </summary>
        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuAnalyseFourrage)

        End Function

#End Region

    End Class

End Namespace
