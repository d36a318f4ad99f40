' Defines the EvteLor poultry ATM Label levy call as a mail-merge edition.
' OnLoadingGroupeDocuments picks the standard or reminder group from the edition mode.
' RechercheEditMasse loads levies filtered by model code 30102 and passes them to the base, and
' LoadEntity maps each history entry to its Cotisation through the linked invoice. Reply tracking
' and reminders are forwarded to the base class's Internal* methods.
Option Explicit On
Option Strict On
Option Infer Off

Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.UI.Core
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.GroupeDocuments.EvteLor
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.UIWorkers

Namespace Editions.Publipostages.EvteLor

	''' <summary>
	''' Poultry ATM Label fee notice for EvteLor. It runs in bulk, records replies and finds items
	''' for reminders.
	''' </summary>
	<System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
	<System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
	Public NotInheritable Class CotisationAtmVolailleLabel
		Inherits ElevageFacturationBasePublipostage(Of Cotisation)
		Implements IEditionMasseCotisationElevage
        Implements ISuiviReponse
        Implements IEditionRelance


#Region " Constructeurs "

        ''' <summary>
        ''' Forwards to the main constructor with Nothing for services and a fixed Annee of 1950;
        ''' direct use is flagged obsolete.
        ''' </summary>
        <Obsolete("Cette surcharge de Sub New() ne doit pas être utilisée directement.")>
        Public Sub New()
            Me.New(Nothing, New Annee(1950))          ' Appelle le constructeur intégrant ok.
        End Sub

        ''' <summary>
        ''' services and annee go to the base, and they reach the groups built in
        ''' OnLoadingGroupeDocuments through the Services and Annee properties.
        ''' </summary>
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

        ''' <summary>
        ''' Model code for this edition; it is the filter passed to LoadForEdition during bulk
        ''' search.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 30102
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Volailles - Cotisation ATM Label"
            End Get
        End Property

        Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' The entry must be an EditHistoFact, and the levy returned is the ComplementCotisation of
        ''' its linked invoice. A null entry throws ArgumentNullException before the cast.
        ''' </summary>
        Protected Overrides Function LoadEntity(ByVal edit As IEditHisto) As Cotisation
			ArgumentNullException.ThrowIfNull(edit, NameOf(edit))
			Return CType(edit, EditHistoFact).LinkedFacture.ComplementCotisation
        End Function

#End Region

#Region " Events "

        ''' <summary>
        ''' Normal and Reedition add the ATM Label group, and Rappel and RéeditionRappel add its
        ''' reminder group. Any other mode clears e.Groupes, including what the base handler added
        ''' just before.
        ''' </summary>
        Protected Overrides Sub OnLoadingGroupeDocuments(e As LoadingGroupeDocumentsEventArgs(Of Cotisation))
            MyBase.OnLoadingGroupeDocuments(e)
			ArgumentNullException.ThrowIfNull(e, NameOf(e))
			If e.Mode = ModeEditionDocument.Normal Or e.Mode = ModeEditionDocument.Reedition Then
                e.Groupes.Add(New Grp_CotisationAtmVolailleLabel(Services, Annee))
            ElseIf e.Mode = ModeEditionDocument.Rappel Or e.Mode = ModeEditionDocument.RéeditionRappel Then
                e.Groupes.Add(New Grp_CotisationAtmVolailleLabel_Rappel(Services, Annee))
            Else
                e.Groupes.Clear()
            End If
        End Sub

#End Region

#Region " Implémentation "

        ''' <summary>
        ''' Unlike the DorbeTec levy classes, which call GetAnnees with 2015 alone, this call passes
        ''' two arguments, both 2010.
        ''' </summary>
        Public Overrides ReadOnly Property Annees As AnneeCollection
            Get
                Return Annee.GetAnnees(2010, 2010)
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.EvteLor
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As Editions.TypeDocEdit
            Get
                Return Editions.TypeDocEdit.AppelCotisation
			End Get
        End Property

#End Region

#Region " Implémentation IEditionMasseCotisationElevage "

		''' <summary>
		''' Shows a busy cursor and status text, loads the pending levies for CodeModele and hands
		''' them to InternalRechercheMasseResult. It then restores the cursor and clears the status;
		''' typeCotis must not be null.
		''' </summary>
		Public Sub RechercheEditMasse(maxRecords As Integer, typeCotis As TypeCotisation, dept As Departement, mode As ModeRechercheMasse,
                                      estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean) Implements IEditionMasseCotisationElevage.RechercheEditMasse
            ArgumentNullException.ThrowIfNull(typeCotis, NameOf(typeCotis))
            ParentCursorSetHourglass()
            ParentStatusSetInfo(FormIcons.Loupe, "Recherche des cotisations restant à éditer en masse ...")

            ' The membership flags go in the order Cpl, Cpv, Hcp, Cplv, which differs from this
            ' method's parameter order.
            Dim coll As CotisationCollection = CotisationCollection.LoadForEdition(maxRecords, CodeModele, typeCotis, dept, mode, estAdherantCpl, estAdherantCpv, estAdherantHcp, estAdherantCplv)
            InternalRechercheMasseResult(coll)

            ParentCursorSetDefaut()
            ParentResetAllStatusInfo()
        End Sub

#End Region

#Region " Implémentation ISuiviReponse "

		''' <summary>
		''' Reply tracking forwards to the base: a reply code is recorded here, and non-replies are
		''' searched by dept below.
		''' </summary>
		Sub EnregistreReponse(codeReponse As String) Implements ISuiviReponse.EnregistreReponse
            InternalEnregistreReponse(codeReponse)
        End Sub

		Public Sub RechercheNonReponse(dept As Departement) Implements ISuiviReponse.RechercheNonReponse
			InternalFacturationRechercheNonReponse(dept)
		End Sub

#End Region

#Region " Implémentation IEditionRelance "

        ''' <summary>
        ''' The reminder search and the manual add and remove of reminder entries are all forwarded
        ''' to the base.
        ''' </summary>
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
