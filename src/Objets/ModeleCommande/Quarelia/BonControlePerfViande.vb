' Order form that sets the COTIS article from the quantities of selected group-3 articles, unless
' the form is the CPV_2012_MAN one. Its edition types are AvisPrelevementAutoControlePerfViande
' and RecuControlePerfViande.
Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonControlePerfViande
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

            ArgumentNullException.ThrowIfNull(cde, NameOf(cde))

            Dim cpt As Decimal = 0D

            ' La cotisation
            If Me.UniqueId <> "CPV_2012_MAN" Then

                For Each art As CdeArticle In cde.Articles

                    ' Ranks 1 to 3 and rank 5 count, while rank 4 and ranks above 5 do not. For
                    ' example, rank 4 alone with quantity 2 gives cpt 0, so COTIS becomes 0.
                    If art.RangGroupe = 3 And (art.RangArticle <= 3 Or art.RangArticle = 5) Then cpt = cpt + art.NombreElement

                Next

                For Each art As CdeArticle In cde.Articles

                    ' Each COTIS article found is set to 1 or 0, then the totals are recalculated
                    ' and its article update is raised.
                    If art.TarifArticle.CodeReference = "COTIS" Then

                        art.NombreElement = If(cpt <> 0, 1, 0)
                        cde.RecalculTotaux()
                        Me.OnRequireArticleMaj(New CdeArticleEventArgs(art))

                    End If

                Next

            End If

        End Sub

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' The invoice argument is not used; every invoice gets the same edition type.
        ''' </summary>
        Protected Overrides Function LoadAvisPrelevement(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoControlePerfViande)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuControlePerfViande)

        End Function

#End Region

    End Class

End Namespace
