' Order form that, from 2009 on, fills SecteurCL from the herd's active UniteLaitiere and
' refreshes the totals. From 2008 on, it validates SecteurCL and MoisCL with the same rules as
' BonControleLaitierChevreQuarelia. Its edition types are AvisPrelevementAutoControleLaitier and
' RecuControleLaitier.
Imports GallaTor.Extensions
Imports Lordaren.Elevage.Objets.Arsoe

Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonControleLaitierQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

            ArgumentNullException.ThrowIfNull(cde, NameOf(cde))

            ' Only from 2009 on; before that nothing changes, not even the totals.
            If Not (cde.Annee < 2009) Then

                ' Le secteur CL
                Dim cheptelTiers As Cheptel = TryCast(cde.Tiers, Cheptel)
                ' Filled only when SecteurCL is empty, so an entered value is kept. A tiers that
                ' is not a Cheptel, or that has no active unit, leaves SecteurCL empty, and
                ' ValidateCommande then rejects the order from 2008 on.
                If String.IsNullOrEmpty(cde.SecteurCL) AndAlso cheptelTiers IsNot Nothing AndAlso cheptelTiers.UniteLaitiereActive IsNot Nothing Then cde.SecteurCL = cheptelTiers.UniteLaitiereActive.NumSecteur

                ' Totals and the global update run on every call from 2009 on, whether or not the
                ' sector changed.
                cde.RecalculTotaux()
                Me.OnRequireGlobalMaj(EventArgs.Empty)

            End If

        End Sub

        Public Overrides Function ValidateCommande(cde As Commande) As Boolean

            ArgumentNullException.ThrowIfNull(cde, NameOf(cde))

            Dim t1 As String = "Commande - Saisie incomplète [ID: {0}]".ToFormatInvariant(cde.IdCommande)
            Dim t2 As String = "Commande - Saisie non valide [ID: {0}]".ToFormatInvariant(cde.IdCommande)

            ' From 2008 on, the order needs a sector and a month other than "00". Unless the month
            ' is "B0" or "07", its period must also end no later than DateCreation.
            If cde.Annee >= 2008 Then

                If String.IsNullOrEmpty(cde.SecteurCL) Then

                    GallaTor.UI.Core.UserMessage.MessageWarning(t1, "Le secteur CL est obligatoire pour une prestation Contrôle Laitier.")

                    Return (False)

                End If

                If cde.MoisCL = "00" Then

                    GallaTor.UI.Core.UserMessage.MessageWarning(t1, "Le mois de référence est obligatoire pour une prestation Contrôle Laitier.")

                    Return (False)

                End If

                If cde.MoisCL <> "B0" Then

                    Dim dtFinPeriode As DateOnly = DateOnly.FromDateTime(cde.Annee.DonneDernierJourPeriode(cde.MoisCL))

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
