Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.GroupeDocuments.Quarelia
Imports Lordaren.InterServices.Objets

Namespace Editions.Publipostages.Quarelia
	''' <summary>
	''' Mandate mailing addressed to clients (Tiers), built on a single document group.
	''' </summary>
	Public NotInheritable Class AdhesionPrelevementAutoQuarelia : Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Tiers) : Implements IEditionPonctuelle(Of Tiers)


#Region "Constructeurs"
		''' <summary>
		''' DO NOT USE.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas �tre utilis�e directement.")>
		Public Sub New()
			' Forwards Nothing for services and the fixed year 1950. The Obsolete mark turns any
			' direct call into a compiler warning.
			Me.New(Nothing, New Annee(1950))
		End Sub
		''' <summary>
		''' Cr�e une nouvelle instance du publipostage.
		''' </summary>
		''' <param name="services">Un fournisseur de services.</param>
		''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
		''' <exception cref="ArgumentNullException">Si la r�f�rence annuelle est <see langword="Nothing"/>.</exception>
		Public Sub New(services As IServiceProvider, annee As Annee)
			' The mailing's only group is built from the same services and year passed in.
			MyBase.New(New Grp_AdhesionPrelAuto(services, annee))
		End Sub
#End Region

#Region "Impl�mentation de FacturationBasePublipostage"
		''' <summary>
		''' Charge une entit� � partir d'une instance de <see cref="IEditHisto"/>.
		''' </summary>
		''' <param name="edit">La r�f�rence au document d'�dition pour lequel on doit retrouver l'entit�.</param>
		''' <returns>L'entit� retrouv�e.</returns>
		''' <exception cref="ArgumentException">Si l'entit� n'existe plus.</exception>
		''' <remarks>
		''' Cette fonction ne doit pas manipuler d'instance de <see cref="IDbCommand"/>.
		''' </remarks>
		Protected Overrides Function LoadEntity(edit As IEditHisto) As Tiers
			' Fails on Nothing before the cast is attempted.
			ArgumentNullException.ThrowIfNull(edit)
			' CType throws InvalidCastException if edit is any IEditHisto other than
			' EditHistoFact. The client is read from the history record itself.
			Return CType(edit, EditHistoFact).Tiers
		End Function
#End Region

#Region "Impl�mentation de PublipostageBase(Of T As BaseElementAbstract)"
		''' <summary>
		''' Obtient une valeur qui d�termine si le mod�le de publipostage autorise le choix des documents.
		''' </summary>
		Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
			Get
				' Lets the user pick which documents of the group to produce.
				Return True
			End Get
		End Property
#End Region

#Region "ICollectionPublipostage(Of T As BaseElementAbstract)"
		''' <summary>
		''' Ajoute un nouvel �l�ment � la liste des entit�s qui seront utilis�es pour g�n�rer les documents.
		''' </summary>
		''' <param name="entity">Entit� de type <typeparamref name="Tiers"/></param>
		''' <exception cref="ArgumentNullException">Si <paramref name="entity"/> est Nothing.</exception>
		Public Overloads Sub AjouterElement(entity As Tiers)
			Me.InternalAjouterElement(entity)
		End Sub
		''' <summary>
		''' V�rifie si l'entit� est valide dans le contexte du publipostage.
		''' </summary>
		''' <param name="entity">D�cris avec pr�cision. Les exceptions sont r�serv�es aux cas d'erreurs qui ne concernent pas le d�veloppeur,
		''' simplement l'utilisateur final. Exemple Si le mod�le de publipostage a besoin d'un num�ro RUM et qu'il n'existe pas</param>
		''' <returns>Voil�.</returns>
		Protected Overrides Function CheckElementValidity(entity As Tiers) As Boolean
			' Rejects Nothing before NumeroTiers is read.
			ArgumentNullException.ThrowIfNull(entity)
			' Si ce n'est pas un tiers "client", on s'en fout
			If entity.NumeroTiers.TypeTiers <> Core.Entities.TypeTiersEnum.Eleveur Then Return False
			' Only client tiers reach the base check. Any other tier type is refused first,
			' returning False rather than throwing.
			Return MyBase.CheckElementValidity(entity)
		End Function
		''' <summary>
		''' Supprime un �l�ment de la liste des entit�s qui serviront � g�n�rer les documents.
		''' </summary>
		''' <param name="entity">Entit� de type <typeparamref name="Tiers"/></param>
		''' <exception cref="ArgumentNullException">Si <paramref name="entity"/> est Nothing.</exception>
		Public Overloads Sub SupprimerElement(entity As Tiers)
			Me.InternalSupprimerElement(entity)
		End Sub
#End Region

End Class
End Namespace
