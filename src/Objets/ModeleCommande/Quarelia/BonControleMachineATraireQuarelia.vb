' Order form that sets the FORFAIT article from the quantities of group 1, ranks 2 and above,
' unless the form is the CMAT_2009_REGUL one. Its edition types are AvisPrelevementAutoControleMat
' and RecuControleMat.
Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonControleMachineATraireQuarelia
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

            ' Le Forfait
            If Me.UniqueId <> "CMAT_2009_REGUL" Then

                For Each art As CdeArticle In cde.Articles

                    ' Rank 1 is excluded from the count. For example, ranks 1, 2 and 3 with
                    ' quantities 4, 0 and 1 give cpt 1, so FORFAIT becomes 1.
                    If art.RangGroupe = 1 And art.RangArticle >= 2 Then cpt = cpt + art.NombreElement

                Next

                For Each art As CdeArticle In cde.Articles

                    ' Each FORFAIT article found recalculates the totals and raises its own
                    ' article update.
                    If art.TarifArticle.CodeReference = "FORFAIT" Then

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

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoControleMat)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuControleMat)

        End Function

#End Region

    End Class

End Namespace
