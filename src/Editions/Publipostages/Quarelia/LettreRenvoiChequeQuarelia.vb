' Declares a one-off mailing of Facture entities printed through a single Grp_CourrierRenvoiCheque
' group. Besides adding and removing invoices through IEditionPonctuelle, it implements reply
' tracking and reminders, each delegated to a base helper. Reprints reload the linked invoice from
' an edit history entry. It sets no validity filter of its own, and
' OpenExternalApplicationOnEachElement is not overridden, so the base value applies.
Namespace Editions.Publipostages.Quarelia

	Public NotInheritable Class LettreRenvoiChequeQuarelia
		Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Lordaren.Facturation.Objets.Facture)
		Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Facture), GallaTor.Objets.Editions.ISuiviReponse, GallaTor.Objets.Editions.IEditionRelance

#Region "Constructeur"

		''' <summary>
		''' Cette surcharge de Sub New() ne doit pas être utilisée directement.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			Me.New(Nothing, New GallaTor.Objets.References.Annee(1950))
		End Sub

		Public Sub New(ByVal services As IServiceProvider, ByVal annee As GallaTor.Objets.References.Annee)
			' services and annee reach only the Grp_CourrierRenvoiCheque group. The mono-group
			' base constructor is given that group.
			MyBase.New(New Lordaren.Facturation.Editions.GroupeDocuments.Quarelia.Grp_CourrierRenvoiCheque(services, annee))
		End Sub

#End Region ' #Region "Constructeur" 

#Region "Propriétés"

		Protected Overrides Function LoadEntity(ByVal edit As GallaTor.Objets.Editions.IEditHisto) As Lordaren.Facturation.Objets.Facture
			ArgumentNullException.ThrowIfNull(edit, "edit")
			' Casts to EditHistoFact, which raises InvalidCastException for other history types,
			' and returns the linked invoice.
			Return CType(edit, Lordaren.Facturation.Editions.EditHistoFact).LinkedFacture
		End Function

		Protected Overrides ReadOnly Property AllowChooseDocuments() As Boolean
			Get
				Return True
			End Get
		End Property

#End Region ' #Region "Propriétés" 

#Region "Méthodes"

		Public Overloads Sub AjouterElement(entity As Objets.Facture) Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Facture).AjouterElement
			MyBase.InternalAjouterElement(entity)
		End Sub

		Protected Overrides Function CheckElementValidity(entity As Objets.Facture) As Boolean
			' Adds neither a filter nor a null check: whether an invoice is accepted depends
			' entirely on the base rule.
			Return MyBase.CheckElementValidity(entity)
		End Function

		Public Overloads Sub SupprimerElement(entity As Objets.Facture) Implements GallaTor.Objets.Editions.IEditionPonctuelle(Of Lordaren.Facturation.Objets.Facture).SupprimerElement
			MyBase.InternalSupprimerElement(entity)
		End Sub

		Public Sub EnregistreReponse(codeReponse As String) Implements GallaTor.Objets.Editions.ISuiviReponse.EnregistreReponse
			' Reply codes are recorded by InternalEnregistreReponse. Non-reply searches use the
			' facturation-specific base helper filtered by department.
			MyBase.InternalEnregistreReponse(codeReponse)
		End Sub

		Public Sub RechercheNonReponse(dept As GallaTor.Objets.References.Departement) Implements GallaTor.Objets.Editions.ISuiviReponse.RechercheNonReponse
			MyBase.InternalFacturationRechercheNonReponse(dept)
		End Sub

		Public Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer) Implements GallaTor.Objets.Editions.IEditionRelance.RechercheRelance
			' maxRecords and nbJoursDernierEnvoi are passed unchanged to
			' InternalFacturationRechercheRelance, which performs the reminder search.
			MyBase.InternalFacturationRechercheRelance(maxRecords, nbJoursDernierEnvoi)
		End Sub

		Public Sub AjouterElementRelance(edit As GallaTor.Objets.Editions.BaseEditHisto) Implements GallaTor.Objets.Editions.IEditionRelance.AjouterElementRelance
			' Adding and removing reminder entries work on edit history entries rather than
			' invoices, through the base reminder helpers.
			MyBase.InternalAjouterElementRelance(edit)
		End Sub

		Public Sub SupprimerElementRelance(edit As GallaTor.Objets.Editions.BaseEditHisto) Implements GallaTor.Objets.Editions.IEditionRelance.SupprimerElementRelance
			MyBase.InternalSupprimerElementRelance(edit)
		End Sub

#End Region ' #Region "Méthodes" 

	End Class

End Namespace
