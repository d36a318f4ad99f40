' Order form that requires SecteurCL before base validation and adjusts no article. Its edition
' types are AvisPrelevementAutoControleLaitier and RecuControleLaitier.
Imports GallaTor.Extensions

Namespace Objets.ModeleCommande.Quarelia

    Public NotInheritable Class BonControleLaitierAutresQuarelia
        Inherits ElevageQuareliaBonCommande

#Region "Constructor"

        Public Sub New(bon As BonCommande)

            MyBase.New(bon)

        End Sub

#End Region

#Region "Overriden Properties & Methods"

        Protected Overrides Sub InternalMajArticleSpecifique(cde As Commande)

        End Sub

        ''' <summary>
        ''' SecteurCL is required whatever the year. An empty or Nothing value shows a warning and
        ''' returns False before the base validation runs.
        ''' </summary>
        Public Overrides Function ValidateCommande(cde As Commande) As Boolean

            ArgumentNullException.ThrowIfNull(cde, NameOf(cde))

            Dim t1 As String = "Commande - Saisie incomplète [ID: {0}]".ToFormatInvariant(cde.IdCommande)

            If String.IsNullOrEmpty(cde.SecteurCL) Then

                GallaTor.UI.Core.UserMessage.MessageWarning(t1, "Le secteur CL est obligatoire pour une prestation Contrôle Laitier.")

                Return (False)

            End If

            Return (MyBase.ValidateCommande(cde))

        End Function

#End Region

#Region "Méthodes et Propriétés surchargées qui doivent être définies dans les classes d'implémentation"

        ''' <summary>
        ''' The invoice argument is not used, so the edition type is the same for every invoice.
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
