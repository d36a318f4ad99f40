' Defines three mail-merge editions for DorbeTec: a cattle levy call, a sheep/goat levy call and a
' cheque-return letter on invoices. The two levy classes differ only in their model code, title
' and document-group types. Each one picks a group in OnLoadingGroupeDocuments from the edition
' mode. Each builds its bulk list through CotisationCollection.LoadForEdition, filtered by its own
' CodeModele, and maps a history entry back to its Cotisation through the linked invoice. The
' cheque letter works on Facture directly, with one group fixed at construction, and takes
' invoices one at a time instead of by bulk search; all three forward reply tracking and reminders
' to the base class's Internal* methods.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.UI.Core
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.GroupeDocuments.DorbeTec
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.UIWorkers

Namespace Editions.Publipostages.DorbeTec

	''' <summary>
	''' Cattle levy call edition. Its bulk search, reply and reminder members only forward to the
	''' base class, so what sets it apart is CodeModele, Titre, the group types chosen per mode and
	''' the years from Annees.
	''' </summary>
	<System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
	<System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
	Public NotInheritable Class CotisationBovineDorbeTec
		Inherits ElevageFacturationBasePublipostage(Of Cotisation)
		Implements IEditionMasseCotisationElevage
		Implements ISuiviReponse
		Implements IEditionRelance

#Region " Constructeurs "

		''' <summary>
		''' Forwards to the main constructor with Nothing for services and a fixed Annee of 1950;
		''' the Obsolete attribute flags any direct use.
		''' </summary>
		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			Me.New(Nothing, New Annee(1950))	  ' Appelle le constructeur intégrant ok.
		End Sub

		''' <summary>
		''' services and annee go to the base unchanged, and the same pair reaches every document
		''' group created in OnLoadingGroupeDocuments through the Services and Annee properties.
		''' </summary>
		Public Sub New(services As IServiceProvider, annee As Annee)
			MyBase.New(services, annee)
		End Sub

#End Region 'Constructeurs

#Region " Propriétés "

		''' <summary>
		''' This and the following Boolean overrides are fixed switches read by the base class:
		''' per-element external opening, re-edition, list visibility and document choice are all on
		''' for this edition.
		''' </summary>
		Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property HasReedition As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' RechercheEditMasse passes this code to LoadForEdition, so changing it changes which
		''' levies the bulk search returns.
		''' </summary>
		Public Overrides ReadOnly Property CodeModele As Integer
			Get
				Return 50101
			End Get
		End Property

		Public Overrides ReadOnly Property ShowInList As Boolean
			Get
				Return True
			End Get
		End Property

		Public Overrides ReadOnly Property Titre As String
			Get
				Return "Bovins - Cotisation GDS"
			End Get
		End Property

		Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
			Get
				Return True	  ' Cette valeur est à True, seul l'onglet "Choix modèle" doit être affiché à l'utilisateur, pas celui des "Groupes de documents modèles".
			End Get
		End Property

		''' <summary>
		''' The entry must be an EditHistoFact, or CType throws InvalidCastException; the levy
		''' returned is the ComplementCotisation of the invoice linked to that entry. A null entry
		''' throws ArgumentNullException before the cast.
		''' </summary>
		Protected Overrides Function LoadEntity(ByVal edit As IEditHisto) As Cotisation
			ArgumentNullException.ThrowIfNull(edit, NameOf(edit))
			Return CType(edit, EditHistoFact).LinkedFacture.ComplementCotisation
		End Function

#End Region

#Region " Events "

		''' <summary>
		''' The base handler runs first, then exactly one group is appended according to the mode:
		''' Normal and Reedition get the standard group, and Rappel and RéeditionRappel get the
		''' reminder group. Any other mode empties e.Groupes, which also drops whatever the base
		''' call put there.
		''' </summary>
		Protected Overrides Sub OnLoadingGroupeDocuments(e As LoadingGroupeDocumentsEventArgs(Of Cotisation))
			MyBase.OnLoadingGroupeDocuments(e)
			ArgumentNullException.ThrowIfNull(e, NameOf(e))
			If e.Mode = ModeEditionDocument.Normal Or e.Mode = ModeEditionDocument.Reedition Then
				' Both groups receive this edition's Services and Annee, so they work on the same
				' year as the edition itself.
				e.Groupes.Add(New Grp_CotisationBovineDorbeTec(Services, Annee))
			ElseIf e.Mode = ModeEditionDocument.Rappel Or e.Mode = ModeEditionDocument.RéeditionRappel Then
				e.Groupes.Add(New Grp_CotisationBovineDorbeTec_Rappel(Services, Annee))
			Else
				e.Groupes.Clear()
			End If
		End Sub

#End Region

#Region " Implémentation "

		Public Overrides ReadOnly Property Annees As AnneeCollection
			Get
				Return Annee.GetAnnees(2015)
			End Get
		End Property

		Public Overrides ReadOnly Property CodeOrganisme As String
			Get
				Return QuareliaGlobals.DorbeTec
			End Get
		End Property

		Public Overrides ReadOnly Property TypeDocument As Editions.TypeDocEdit
			Get
				' Cattle calls are kept as levy calls, like the sheep/goat calls.
				Return Editions.TypeDocEdit.AppelCotisation
			End Get
		End Property

#End Region

#Region " Implémentation IEditionMasseCotisationElevage "

		''' <summary>
		''' Bulk search shows a busy cursor and a status message, loads the levies still to be
		''' edited for this CodeModele and hands them to InternalRechercheMasseResult. It then
		''' restores the cursor and clears the status. typeCotis must not be null, and the other
		''' filters go straight to LoadForEdition.
		''' </summary>
		Public Sub RechercheEditMasse(maxRecords As Integer, typeCotis As TypeCotisation, dept As Departement, mode As ModeRechercheMasse,
																	estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean) Implements IEditionMasseCotisationElevage.RechercheEditMasse
			ArgumentNullException.ThrowIfNull(typeCotis, NameOf(typeCotis))
			ParentCursorSetHourglass()
			ParentStatusSetInfo(FormIcons.Loupe, "Recherche des cotisations restant à éditer en masse ...")

			' The membership flags are passed in the order Cpl, Cpv, Hcp, Cplv, not in this
			' method's parameter order, so a change to either signature must keep each flag
			' matched by name.
			Dim coll As CotisationCollection = CotisationCollection.LoadForEdition(maxRecords, CodeModele, typeCotis, dept, mode, estAdherantCpl, estAdherantCpv, estAdherantHcp, estAdherantCplv)
			InternalRechercheMasseResult(coll)

			ParentCursorSetDefaut()
			ParentResetAllStatusInfo()
		End Sub

#End Region

#Region " Implémentation ISuiviReponse "

		''' <summary>
		''' Reply tracking and the reminder members below only forward to the base Internal*
		''' methods, which decide what is recorded and searched.
		''' </summary>
		Sub EnregistreReponse(codeReponse As String) Implements ISuiviReponse.EnregistreReponse
			InternalEnregistreReponse(codeReponse)
		End Sub

		Public Sub RechercheNonReponse(dept As Departement) Implements ISuiviReponse.RechercheNonReponse
			InternalFacturationRechercheNonReponse(dept)
		End Sub

#End Region

#Region " Implémentation IEditionRelance "

		Public Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer) Implements IEditionRelance.RechercheRelance
			InternalFacturationRechercheRelance(maxRecords, nbJoursDernierEnvoi)
		End Sub

		Public Overloads Sub AjouterElementRelance(ByVal edit As BaseEditHisto) Implements IEditionRelance.AjouterElementRelance
			InternalAjouterElementRelance(edit)
		End Sub

		Public Overloads Sub SupprimerElementRelance(ByVal edit As BaseEditHisto) Implements IEditionRelance.SupprimerElementRelance
			InternalSupprimerElementRelance(edit)

		End Sub

#End Region


	End Class

	''' <summary>
	''' Sheep/goat counterpart of the cattle class, with the same members and flow but model code
	''' 51101, its own title and the OvineCaprine groups.
	''' </summary>
	<System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
	<System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
	Public NotInheritable Class CotisationOvineCaprineDorbeTec
		Inherits ElevageFacturationBasePublipostage(Of Cotisation)
        Implements IEditionMasseCotisationElevage
        Implements ISuiviReponse
        Implements IEditionRelance

#Region " Constructeurs "

        ''' <summary>
        ''' Same as the cattle class: forwards with Nothing for services and a fixed Annee of 1950.
        ''' </summary>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Public Sub New()
            Me.New(Nothing, New Annee(1950))          ' Appelle le constructeur intégrant ok.
        End Sub

        Public Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(services, annee)
        End Sub

#End Region 'Constructeurs

#Region " Propriétés "

        Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition As Boolean
            Get
                Return True
			End Get
        End Property

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                ' This code filters LoadForEdition in RechercheEditMasse, which keeps the
                ' sheep/goat bulk list apart from the cattle one (50101).
                Return 51101
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Ovins/Caprins - Cotisation GDS"
            End Get
        End Property

        Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The entry must be an EditHistoFact, and the levy returned is the ComplementCotisation of
        ''' its linked invoice.
        ''' </summary>
        Protected Overrides Function LoadEntity(ByVal edit As IEditHisto) As Cotisation
			ArgumentNullException.ThrowIfNull(edit, NameOf(edit))
            Return CType(edit, EditHistoFact).LinkedFacture.ComplementCotisation
        End Function

#End Region

#Region " Events "

        ''' <summary>
        ''' Same mode rule as the cattle class, using the OvineCaprine standard and reminder groups;
        ''' any other mode clears the list, including entries from the base call.
        ''' </summary>
        Protected Overrides Sub OnLoadingGroupeDocuments(e As LoadingGroupeDocumentsEventArgs(Of Cotisation))
            MyBase.OnLoadingGroupeDocuments(e)
			ArgumentNullException.ThrowIfNull(e, NameOf(e))
			If e.Mode = ModeEditionDocument.Normal Or e.Mode = ModeEditionDocument.Reedition Then
                e.Groupes.Add(New Grp_CotisationOvineCaprineDorbeTec(Services, Annee))
            ElseIf e.Mode = ModeEditionDocument.Rappel Or e.Mode = ModeEditionDocument.RéeditionRappel Then
                e.Groupes.Add(New Grp_CotisationOvineCaprineDorbeTec_Rappel(Services, Annee))
            Else
                e.Groupes.Clear()
            End If
        End Sub

#End Region

#Region " Implémentation "

        Public Overrides ReadOnly Property Annees As AnneeCollection
            Get
                Return Annee.GetAnnees(2015)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.DorbeTec
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As Editions.TypeDocEdit
            Get
                Return Editions.TypeDocEdit.AppelCotisation
            End Get
        End Property

#End Region

#Region " Implémentation IEditionMasseCotisationElevage "

        Public Sub RechercheEditMasse(maxRecords As Integer, typeCotis As TypeCotisation, dept As Departement, mode As ModeRechercheMasse,
                                      estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean) Implements IEditionMasseCotisationElevage.RechercheEditMasse
			ArgumentNullException.ThrowIfNull(typeCotis, NameOf(typeCotis))
            ParentCursorSetHourglass()
            ParentStatusSetInfo(FormIcons.Loupe, "Recherche des cotisations restant à éditer en masse ...")

            ' The flags go in the same order as in the cattle class: Cpl, Cpv, Hcp, Cplv.
            Dim coll As CotisationCollection = CotisationCollection.LoadForEdition(maxRecords, CodeModele, typeCotis, dept, mode, estAdherantCpl, estAdherantCpv, estAdherantHcp, estAdherantCplv)
            InternalRechercheMasseResult(coll)

            ParentCursorSetDefaut()
            ParentResetAllStatusInfo()
        End Sub

#End Region

#Region " Implémentation ISuiviReponse "

		Sub EnregistreReponse(codeReponse As String) Implements ISuiviReponse.EnregistreReponse
            InternalEnregistreReponse(codeReponse)
        End Sub

		Public Sub RechercheNonReponse(dept As Departement) Implements ISuiviReponse.RechercheNonReponse
			InternalFacturationRechercheNonReponse(dept)
		End Sub

#End Region

#Region " Implémentation IEditionRelance "

        Public Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer) Implements IEditionRelance.RechercheRelance
            InternalFacturationRechercheRelance(maxRecords, nbJoursDernierEnvoi)
        End Sub

        Public Overloads Sub AjouterElementRelance(ByVal edit As BaseEditHisto) Implements IEditionRelance.AjouterElementRelance
            InternalAjouterElementRelance(edit)
        End Sub

        Public Overloads Sub SupprimerElementRelance(ByVal edit As BaseEditHisto) Implements IEditionRelance.SupprimerElementRelance
            InternalSupprimerElementRelance(edit)

		End Sub

#End Region

	End Class

	''' <summary>
	''' Cheque-return letter on invoices. Unlike the levy classes, it has a single group fixed at
	''' construction and no per-mode selection, and invoices are added or removed one at a time
	''' through IEditionPonctuelle instead of by bulk search.
	''' </summary>
	Public NotInheritable Class LettreRenvoiChequeDorbeTec
		Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Facture)
		Implements IEditionPonctuelle(Of Facture)
		Implements ISuiviReponse
		Implements IEditionRelance

#Region " Constructeurs "

		<Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
		Public Sub New()
			Me.New(Nothing, New Annee(1950))          ' Appelle le constructeur intégrant ok.
		End Sub

		Public Sub New(services As IServiceProvider, annee As Annee)
			' services and annee reach only the group, and the base is built from that single
			' group instead of from the pair.
			MyBase.New(New Grp_CourrierRenvoiChequeDorbeTec(services, annee))
		End Sub

#End Region 'Constructeurs

#Region " Propriétés "

		''' <summary>
		''' Entities here are invoices, so the linked Facture of the history entry is returned
		''' directly; an entry that is not an EditHistoFact fails the cast.
		''' </summary>
		Protected Overrides Function LoadEntity(ByVal edit As IEditHisto) As Facture
			ArgumentNullException.ThrowIfNull(edit, NameOf(edit))
			Return CType(edit, EditHistoFact).LinkedFacture
		End Function

		Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
			Get
				Return True
			End Get
		End Property

		''' <summary>
		''' Manual add of a single invoice, forwarded to the base list handling; SupprimerElement
		''' below is the matching removal.
		''' </summary>
		Sub AjouterElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).AjouterElement
			InternalAjouterElement(entity)
		End Sub

		''' <summary>
		''' Validity is decided entirely by the base check.
		''' </summary>
		Protected Overrides Function CheckElementValidity(entity As Facture) As Boolean
			Return MyBase.CheckElementValidity(entity)
		End Function

		Sub SupprimerElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).SupprimerElement
			InternalSupprimerElement(entity)
		End Sub

#End Region

#Region " Implémentation ISuiviReponse "

		''' <summary>
		''' Reply and reminder members forward to the base exactly as in the levy classes.
		''' </summary>
		Sub EnregistreReponse(codeReponse As String) Implements ISuiviReponse.EnregistreReponse
			InternalEnregistreReponse(codeReponse)
		End Sub

		Public Sub RechercheNonReponse(dept As Departement) Implements ISuiviReponse.RechercheNonReponse
			InternalFacturationRechercheNonReponse(dept)
		End Sub

#End Region

#Region " Implémentation IEditionRelance "

		Public Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer) Implements IEditionRelance.RechercheRelance
			InternalFacturationRechercheRelance(maxRecords, nbJoursDernierEnvoi)
		End Sub

		Public Overloads Sub AjouterElementRelance(ByVal edit As BaseEditHisto) Implements IEditionRelance.AjouterElementRelance
			InternalAjouterElementRelance(edit)
		End Sub

		Public Overloads Sub SupprimerElementRelance(ByVal edit As BaseEditHisto) Implements IEditionRelance.SupprimerElementRelance
			InternalSupprimerElementRelance(edit)

		End Sub

#End Region

	End Class

End Namespace
