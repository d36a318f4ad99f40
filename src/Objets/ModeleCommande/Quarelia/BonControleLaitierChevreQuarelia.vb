' Order form that adjusts no article and, from year 2008 on, validates SecteurCL and the reference
' month MoisCL before the base validation. Its edition types are
' AvisPrelevementAutoControleLaitier and RecuControleLaitier.
Imports GallaTor.Extensions

Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonControleLaitierChevreQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

        End Sub

        Public Overrides Function ValidateCommande(cde As Commande) As Boolean

            ArgumentNullException.ThrowIfNull(cde, NameOf(cde))

            Dim t1 As String = "Commande - Saisie incomplète [ID: {0}]".ToFormatInvariant(cde.IdCommande)
            Dim t2 As String = "Commande - Saisie non valide [ID: {0}]".ToFormatInvariant(cde.IdCommande)

            ' These checks apply only from year 2008; earlier orders go straight to the base
            ' validation.
            If cde.Annee >= 2008 Then

                If String.IsNullOrEmpty(cde.SecteurCL) Then

                    GallaTor.UI.Core.UserMessage.MessageWarning(t1, "Le secteur CL est obligatoire pour une prestation Contrôle Laitier.")

                    Return (False)

                End If

                ' Month "00" counts as unset.
                If cde.MoisCL = "00" Then

                    GallaTor.UI.Core.UserMessage.MessageWarning(t1, "Le mois de référence est obligatoire pour une prestation Contrôle Laitier.")

                    Return (False)

                End If

                ' "B0" skips the date check entirely.
                If cde.MoisCL <> "B0" Then

                    Dim dtFinPeriode As DateOnly = DateOnly.FromDateTime(cde.Annee.DonneDernierJourPeriode(cde.MoisCL))

                    ' The last day of the MoisCL period must not fall after DateCreation, except
                    ' for month "07", which is exempt. For example, an order created before its
                    ' period ends is rejected.
                    If cde.MoisCL <> "07" And dtFinPeriode > cde.DateCreation Then

                        GallaTor.UI.Core.UserMessage.MessageWarning(t2, "Le mois de référence doit être strictment inférieur au mois de saisie.")

                        Return (False)

                    End If

                End If


            End If

            Return (MyBase.ValidateCommande(cde))

        End Function

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' The invoice argument is not used; every invoice gets the same edition type.
        ''' </summary>
        Protected Overrides Function LoadAvisPrelevement(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoControleLaitier)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuControleLaitier)

        End Function

#End Region

    End Class

End Namespace
