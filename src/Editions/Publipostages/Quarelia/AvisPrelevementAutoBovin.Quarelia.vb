Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.GroupeDocuments.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.Publipostages.Quarelia
''' <summary>
''' Repr�sente un <see cref="Quarelia.AvisPrelevementAutoBovin"/> pour publipostage.
''' </summary>
Public NotInheritable Class AvisPrelevementAutoBovin : Inherits BaseAvisPrelevementAuto

#Region "Constructeurs"
	''' <summary>
	''' DO NOT USE.
	''' </summary>
	<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
	Public Sub New()
		Me.New(Nothing, New Annee(1950))
	End Sub
	''' <summary>
	''' Crée une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un fournisseur de services.</param>
	''' <param name="annee">Réference à l'année d'édition.</param>
	''' <exception cref="ArgumentNullException">Si la référence annuelle est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		' Binds this mailing to the bovine debit-notice group.
		MyBase.New(New Grp_AvisPrelevementAuto_Bovin(services, annee))
	End Sub
#End Region

	Protected Overrides Function CheckElementValidity(entity As Facture) As Boolean
		Global.System.ArgumentNullException.ThrowIfNull(entity)
    ' Refused only when both hold: the category is not IPGBO and TypeSpecial is set. For example,
    ' CLAIT with an empty TypeSpecial passes. And evaluates both sides.
    If entity.Prestation.CodeCategorie <> "IPGBO" And Not String.IsNullOrEmpty(entity.Prestation.TypeSpecial) Then Return False
    Return MyBase.CheckElementValidity(entity)
  End Function

End Class
End Namespace
