' Declares a one-off mailing of Facture entities printed through a single Grp_DetailTitre document
' group. Elements are added and removed through IEditionPonctuelle, and reprints reload the
' invoice linked to an edit history entry. CheckElementValidity refuses invoices that may not
' receive this edition before deferring to the base rules.
Namespace Editions.Publipostages.Quarelia

	Public NotInheritable Class DetailTitre
		Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Lordaren.Facturation.Objets.Facture)
		Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Facture)

#Region "Constructeur"

		''' <summary>
		''' Cette surcharge de Sub New() ne doit pas être utilisée directement.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			Me.New(Nothing, New GallaTor.Objets.References.Annee(1950))
		End Sub

		Public Sub New(ByVal services As IServiceProvider, ByVal annee As GallaTor.Objets.References.Annee)
			' services and annee are used only to build the document group. The mono-group base
			' constructor receives that group alone.
			MyBase.New(New Lordaren.Facturation.Editions.GroupeDocuments.Quarelia.Grp_DetailTitre(services, annee))
		End Sub

#End Region ' #Region "Constructeur" 

#Region "Propriétés"

		Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement() As Boolean
			Get
				Return True
			End Get
		End Property

		Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Lordaren.Facturation.Objets.Facture
			ArgumentNullException.ThrowIfNull(edit, "edit")
			' Casts to EditHistoFact, which throws InvalidCastException for other history types,
			' and returns the linked invoice itself.
			Return CType(edit, Lordaren.Facturation.Editions.EditHistoFact).LinkedFacture
		End Function

		Protected Overrides ReadOnly Property AllowChooseDocuments() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' #Region "Propriétés" 

#Region "Méthodes"

		Public Overloads Sub AjouterElement(ByVal entity As Objets.Facture) Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Facture).AjouterElement
			MyBase.InternalAjouterElement(entity)
		End Sub

		Protected Overloads Overrides Function CheckElementValidity(ByVal entity As Objets.Facture) As Boolean
			' An invoice is refused when it is not invoiced, has no title, is from another year,
			' or already has its title copy edition. Only an invoice passing all four checks
			' reaches the base check.
			ArgumentNullException.ThrowIfNull(entity, "entity")

			' La facture n'est pas facturée
			If Not entity.EstFacture Then
				Return False
			End If

			' Pas de titre 
			If Not entity.HasTitre Then
				Return False
			End If

			' Facture d'une autre année
			If entity.Annee.Notation2Chiffres <> MyBase.Annee.Notation2Chiffres Then
				Return False
			End If

			' Edition de copie titre déjà faite 
			If entity.HasEditionCopieTitre Then
				Return False
			End If

			Return MyBase.CheckElementValidity(entity)
		End Function

		Public Overloads Sub SupprimerElement(ByVal entity As Objets.Facture) Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Facture).SupprimerElement
			MyBase.InternalSupprimerElement(entity)
		End Sub

#End Region ' #Region "Méthodes" 

	End Class

End Namespace
