' Declares a one-off mailing of Facture entities printed through a single Grp_LettreAbandonCvo
' group. Invoices enter and leave through IEditionPonctuelle, and reprints reload the linked
' invoice from an edit history entry. CheckElementValidity admits only invoices with a
' contribution complement and a withdrawn CVO that pass the campaign and title test, belong to
' this year, and have not had the letter yet.
Namespace Editions.Publipostages.Quarelia

	Public NotInheritable Class LettreAbandonCvo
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
			' services and annee build the document group only, and the base constructor receives
			' that group.
			MyBase.New(New Lordaren.Facturation.Editions.GroupeDocuments.Quarelia.Grp_LettreAbandonCvo(services, annee))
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
			' Casts to EditHistoFact, so any other history type raises InvalidCastException, and
			' returns the linked invoice.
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
			' Checks run in a fixed order, and the first failing one returns False. The base rules
			' are consulted only when every local check passes.
			ArgumentNullException.ThrowIfNull(entity, "entity")

			' Pas de complément de CVO 
			If Not entity.HasComplementCotisation Then
				Return False
			End If

			' Pas de CVO rétrocédée
			If Not entity.HasCvoRetiree Then
				Return False
			End If

			' Pas de titre ni de CVO pour les exercices <= 2009
			If entity.Campagne <= 2010 AndAlso entity.HasCvo AndAlso Not (entity.HasTitre And entity.AnneeTitre = 2009) Then
				Return False
			End If

			' Facture d'une autre année
			If entity.Annee.Notation2Chiffres <> MyBase.Annee.Notation2Chiffres Then
				Return False
			End If

			' Edition déjà faite
			If entity.HasEditionLettreAbandonCvo Then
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
