Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.GroupeDocuments.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.Publipostages.Quarelia
''' <summary>
''' Repr�sente un <see cref="AvisPrelevementAutoControleLaitier"/> pour publipostage.
''' </summary>
Public NotInheritable Class AvisPrelevementAutoControleLaitier : Inherits BaseAvisPrelevementAuto

#Region "Constructeurs"
	''' <summary>
	''' DO NOT USE.
	''' </summary>
	<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
	Public Sub New()
		Me.New(Nothing, New Annee(1950))
	End Sub
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un fournisseur de services.</param>
	''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si la r�f�rence annuelle est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		' Binds this mailing to the milk-control debit-notice group.
		MyBase.New(New Grp_AvisPrelevementAuto_ControleLaitier(services, annee))
	End Sub
#End Region

	Protected Overrides Function CheckElementValidity(entity As Facture) As Boolean
		Global.System.ArgumentNullException.ThrowIfNull(entity)
		' Only CLAIT passes to the base check. A Nothing code compares as empty and is refused.
		' Prestation is read unchecked and must be set.
		If entity.Prestation.CodeCategorie <> "CLAIT" Then Return False
		Return MyBase.CheckElementValidity(entity)
	End Function

End Class
End Namespace
