' Defines the sheep and goat annual contribution call mailing on model 21103, which prints
' Cotisation entities taken from invoice edit history. The base publipostage class runs the
' edition, reading the settings here, asking OnLoadingGroupeDocuments for document groups
' according to mode and year, and calling PromptUserBeforePrinterChoice before the printer is
' chosen. The mass search loads candidates by model code, and response tracking and reminders
' forward to the base class's Internal methods.
Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.UI.Core
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.GroupeDocuments.Quarelia
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.UIWorkers

Namespace Editions.Publipostages.Quarelia

#Region " OVINS/CAPRINS Quarelia - APPEL COTISATION ANNUELLE "
''' <summary>
''' Correspond au publipostage 'APPEL COTISATION ANNUELLE' sur modèle de courrier 21103.
''' </summary>
<System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Public NotInheritable Class CotisationOvineCaprineQuarelia
    Inherits ElevageFacturationBasePublipostage(Of Cotisation)
    Implements IEditionMasseCotisationElevage
    Implements ISuiviReponse
    Implements IEditionRelance

#Region "Constructeurs"

    ''' <summary>
    ''' The Obsolete attribute gives compiled callers a warning; this chains to the main constructor
    ''' with no service provider and the year 1950.
    ''' </summary>
    <Obsolete("Cette surcharge de Sub New() ne doit pas �tre utilis�e directement.")>
    Public Sub New()
        Me.New(Nothing, New Annee(1950))
    End Sub

    ''' <summary>
    ''' Construit une instance de <see cref="CotisationOvineCaprineQuarelia"/> avec les valeurs par défaut.
    ''' </summary>
    Public Sub New(services As IServiceProvider, annee As Annee)
        MyBase.New(services, annee)
    End Sub

#End Region

#Region "Impl�mentation des membres de ElevageFacturationBasePublipostage(Of Cotisation)"

    Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' �tat indiquant si ce Publipostage est accompagnable de documents compl�mentaires (reed.).
    ''' </summary>
    Public Overrides ReadOnly Property HasReedition As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Code du mod�le � utiliser lors de l'�dition.
    ''' </summary>
    ''' <value>21103</value>
    Public Overrides ReadOnly Property CodeModele As Integer
        Get
            ' RechercheEditMasse passes this value to CotisationCollection.LoadForEdition, so it
            ' selects which records the mass search requests.
            Return 21103
        End Get
    End Property

    ''' <summary>
    ''' �tat indiquant si ce Publipostage doit s'afficher dans la liste des �ditions de tout type.
    ''' </summary>
    Public Overrides ReadOnly Property ShowInList As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Titre du publipostage.
    ''' </summary>
    Public Overrides ReadOnly Property Titre As String
        Get
            Return "Ovins/Caprins - Appel Cotisation Annuelle"
        End Get
    End Property

    ''' <summary>
    ''' Indique si l'appl peut saisir avec cet objet le type de document (mono-groupe / multi-groupes).
    ''' </summary>
    Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' The row must be an EditHistoFact or CType throws InvalidCastException; the contribution
    ''' returned is the ComplementCotisation of the row's linked invoice.
    ''' </summary>
    Protected Overrides Function LoadEntity(edit As IEditHisto) As Cotisation
        ArgumentNullException.ThrowIfNull(edit)
        Return CType(edit, EditHistoFact).LinkedFacture.ComplementCotisation
    End Function

    ''' <summary>
    ''' The base handler runs before the mode is examined; the Else branch clears the list, so any
    ''' mode other than first take, retake and the two reminders leaves no group to print.
    ''' </summary>
    Protected Overrides Sub OnLoadingGroupeDocuments(e As LoadingGroupeDocumentsEventArgs(Of Cotisation))
        MyBase.OnLoadingGroupeDocuments(e)
        ArgumentNullException.ThrowIfNull(e)

        If e.Mode = ModeEditionDocument.PremierePrise Or e.Mode = ModeEditionDocument.RePrise Then
            e.Groupes.Add(New Grp_CotisationOvineCaprine(Services, Annee))

            ' Example: a retake for 2010 yields the sheep and goat letter group plus the sheep and
            ' goat direct debit notice group, while a retake for 2009 yields only the letter
            ' group.
            If Annee >= 2010 Then
                e.Groupes.Add(New Grp_AvisPrelevementAuto_CotisationOC(Services, Annee))
            End If

        ElseIf e.Mode = ModeEditionDocument.PremierRappel Or e.Mode = ModeEditionDocument.DeuxiemeRappel Then
            e.Groupes.Add(New Grp_CotisationOvineCaprine_Rappel(Services, Annee))
        Else
            e.Groupes.Clear()
        End If
    End Sub

    ''' <summary>
    ''' No warning is shown before 2010; from 2010 on every mode shows one, and only the wording
    ''' changes.
    ''' </summary>
    Protected Overrides Sub PromptUserBeforePrinterChoice(mode As ModeEditionDocument)
        If Annee >= 2010 Then
            If mode = ModeEditionDocument.PremierePrise Or mode = ModeEditionDocument.RePrise Then
                ' Example: a first take for 2011 asks for a colour duplex printer, a first take
                ' for 2012 asks only for duplex.
                Select Case Annee
                    Case 2010, 2011
                        'OBLIGATION DE REALISER LE PUBLIPOSTAGE AVEC UNE IMPRIMANTE COULEUR
                        UserMessage.MessageWarning("ATTENTION !", "Pour r�aliser cette impression, veuillez choisir une imprimante COULEUR configur�e en RECTO/VERSO.")
                    Case Else
                        UserMessage.MessageWarning("ATTENTION !", "Pour r�aliser cette impression, veuillez choisir une imprimante configur�e en Recto/Verso.")
                End Select
            Else
                ' Reminder modes, and any mode other than first take and retake, always get the
                ' plain duplex wording from 2010 on, whatever the year.
                UserMessage.MessageWarning("ATTENTION !", "Pour r�aliser cette impression, veuillez choisir une imprimante configur�e en Recto/Verso.")
            End If
        End If

        ' The base method is called after the warning, whichever branch ran.
        MyBase.PromptUserBeforePrinterChoice(mode)
    End Sub

    Public Overrides ReadOnly Property Annees As AnneeCollection
        Get
            ' The selectable years come from Annee.GetAnnees with the single argument 2009.
            Return Annee.GetAnnees(2009)
        End Get
    End Property

    Public Overrides ReadOnly Property CodeOrganisme As String
        Get
            Return QuareliaGlobals.ServiceElevageQuarelia
        End Get
    End Property

    Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
        Get
            Return TypeDocEdit.AppelCotisation
        End Get
    End Property

#End Region

#Region "Impl�mentation de ISuiviMasse"

    ''' <summary>
    ''' Sets a wait cursor and a search status, passes the loaded list to
    ''' InternalRechercheMasseResult, then restores the cursor and clears all status messages;
    ''' typeCotis must not be Nothing.
    ''' </summary>
    Public Sub RechercheEditMasse(maxRecords As Integer, typeCotis As TypeCotisation, dept As Departement, mode As ModeRechercheMasse, estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean) Implements IEditionMasseCotisationElevage.RechercheEditMasse
        ArgumentNullException.ThrowIfNull(typeCotis)

        Me.ParentCursorSetHourglass()
        Me.ParentStatusSetInfo(FormIcons.Loupe, "Recherche des cotisations restant � �diter en masse ...")

        ' Calls the LoadForEdition overload that takes only the record limit, model code 21103,
        ' contribution type, department and search mode, so no membership flag reaches the search.
        Dim lst As CotisationCollection = CotisationCollection.LoadForEdition(maxRecords, Me.CodeModele, typeCotis, dept, mode)
        Me.InternalRechercheMasseResult(lst)

        Me.ParentCursorSetDefaut()
        Me.ParentResetAllStatusInfo()
    End Sub

#End Region

#Region "Impl�mentation de ISuiviReponse"

    ''' <summary>
    ''' The response code and the department go unchanged to the base class, which records responses
    ''' and searches for non-responses.
    ''' </summary>
    Public Sub EnregistreReponse(codeReponse As String) Implements ISuiviReponse.EnregistreReponse
        Me.InternalEnregistreReponse(codeReponse)
    End Sub

    Public Sub RechercheNonReponse(dept As Departement) Implements ISuiviReponse.RechercheNonReponse
        Me.InternalFacturationRechercheNonReponse(dept)
    End Sub

#End Region

#Region "Impl�mentation de IEditionRelance"

    ''' <summary>
    ''' Reminder searches and the adding or removing of reminder history rows are delegated to the
    ''' base class with no checks here.
    ''' </summary>
    Public Sub RechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer) Implements IEditionRelance.RechercheRelance
        Me.InternalFacturationRechercheRelance(maxRecords, nbJoursDernierEnvoi)
    End Sub

    Public Sub AjouterElementRelance(edit As BaseEditHisto) Implements IEditionRelance.AjouterElementRelance
        Me.InternalAjouterElementRelance(edit)
    End Sub

    Public Sub SupprimerElementRelance(edit As BaseEditHisto) Implements IEditionRelance.SupprimerElementRelance
        Me.InternalSupprimerElementRelance(edit)
    End Sub

#End Region

End Class
#End Region

End Namespace
