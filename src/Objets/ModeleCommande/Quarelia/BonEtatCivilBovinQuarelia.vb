Namespace Objets.ModeleCommande.Quarelia

    ''' <summary>
    ''' Bovine identification order form. It has no computed articles.
    ''' </summary>
    Public NotInheritable Class BonEtatCivilBovinQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        ''' <summary>
        ''' Only forwards the BonCommande to the ElevageQuareliaBonCommande constructor; this
        ''' subclass initialises nothing further.
        ''' </summary>
        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        ''' <summary>
        ''' Does nothing with the Commande it receives, so whatever articles the order holds after
        ''' the base class runs stay as they are.
        ''' </summary>
        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

        End Sub

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' Uses the generic Divers templates.
        ''' </summary>
        Protected Overrides Function LoadAvisPrelevement(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            ' The result is a System.Type, not an instance, and it is the same for every invoice
            ' because fact is never read. It matches the sheep and pig forms.
            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoDivers)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            ' This is the same fixed choice as above: RecuDivers, whatever invoice is passed.
            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuDivers)

        End Function

#End Region

    End Class

End Namespace
