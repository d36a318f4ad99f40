' Order form whose specific update sets the FORFAIT article to 1 when any group-2 article has a
' non-zero quantity, and to 0 otherwise. Its edition types are
' AvisPrelevementAutoControleCroissanceOvins and RecuControleCroissanceOvins.
Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonControleCroissanceOvinsQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

            ArgumentNullException.ThrowIfNull(cde, NameOf(cde))

            ' Group-2 quantities of 2 and 0 give cpt 2, so FORFAIT becomes 1; when every group-2
            ' quantity is zero, FORFAIT becomes 0.
            Dim cpt As Decimal = 0D

            ' Le forfait
            For Each art As CdeArticle In cde.Articles

                If art.RangGroupe = 2 Then cpt = cpt + art.NombreElement

            Next

            ' Runs only after the count is complete. Each FORFAIT article found recalculates the
            ' totals and raises its own article update.
            For Each art As CdeArticle In cde.Articles

                If art.TarifArticle.CodeReference = "FORFAIT" Then

                    art.NombreElement = If(cpt <> 0, 1, 0)
                    cde.RecalculTotaux()
                    Me.OnRequireArticleMaj(New CdeArticleEventArgs(art))

                End If

            Next

        End Sub

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' The invoice argument is not used, so every invoice gets the same edition type.
        ''' </summary>
        Protected Overrides Function LoadAvisPrelevement(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoControleCroissanceOvins)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuControleCroissanceOvins)

        End Function

#End Region

    End Class

End Namespace
