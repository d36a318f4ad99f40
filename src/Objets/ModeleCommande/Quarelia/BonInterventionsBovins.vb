' Order form that adjusts no article and asks the user before billing a herd without an active "B"
' production. Its edition types are AvisPrelevementAutoBovin and RecuBovin.
Imports GallaTor.Extensions
Imports Lordaren.Elevage.Objets.Arsoe

Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonInterventionsBovins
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

            ' A tiers that is not a Cheptel goes straight to the base validation.
            Dim cheptelTiers As Cheptel = TryCast(cde.Tiers, Cheptel)

            If cheptelTiers IsNot Nothing Then

                Dim t1 As String = "Commande - Saisie incomplète [ID: {0}]".ToFormatInvariant(cde.IdCommande)

                ' With no active "B" production, the user decides: Yes returns True without
                ' running the base validation, and any other answer returns False.
                If cheptelTiers.GetProductionActive("B") Is Nothing Then

                    Return (GallaTor.UI.Core.UserMessage.MessageQuestion(GallaTor.UI.Core.MessageQuestionType.Warning, t1, "Le cheptel qui passe commande n'est pas actif au niveau de l'espèce bovine " & Environment.NewLine & "Voulez-vous quand-même facturer ce cheptel ?") = GallaTor.UI.Core.UserMessageResponse.Yes)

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

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.AvisPrelevementAutoBovin)

        End Function

        Protected Overrides Function LoadRecu(fact As Lordaren.Facturation.Objets.Facture) As System.Type

            Return GetType(Lordaren.Facturation.Editions.Publipostages.Quarelia.RecuBovin)

        End Function

#End Region

    End Class

End Namespace
