' Defines the bovine annual contribution call mailing on model 20101, which prints Cotisation
' entities taken from invoice edit history. The base publipostage class drives the edition,
' reading this class's settings, requesting document groups from OnLoadingGroupeDocuments
' according to mode and year, and calling PromptUserBeforePrinterChoice before the printer choice.
' The mass search uses the model code to load candidates, and response tracking and reminder
' members forward to Internal methods of the base class.
Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.UI.Core
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.GroupeDocuments.Quarelia
Imports Lordaren.Facturation.Objets
Imports Lordaren.Facturation.UIWorkers

Namespace Editions.Publipostages.Quarelia

#Region " Bovins - APPEL COTISATION ANNUELLE "
''' <summary>
''' Correspond au publipostage 'APPEL COTISATION ANNUELLE' sur modèle de courrier 20101.
''' </summary>
<System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Public NotInheritable Class CotisationBovineQuarelia
    Inherits ElevageFacturationBasePublipostage(Of Cotisation)
    Implements IEditionMasseCotisationElevage
    Implements ISuiviReponse
    Implements IEditionRelance

#Region "Constructeurs"

    ''' <summary>
    ''' The Obsolete attribute makes compiled callers get a warning; the call chains to the main
    ''' constructor with no service provider and the year 1950.
    ''' </summary>
    <Obsolete("Cette surcharge de Sub New() ne doit pas �tre utilis�e directement.")>
    Public Sub New()
        Me.New(Nothing, New Annee(1950))
    End Sub

    ''' <summary>
    ''' Construit une instance de <see cref="CotisationBovineQuarelia"/> avec les valeurs par défaut.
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
    ''' <value>20101</value>
    Public Overrides ReadOnly Property CodeModele As Integer
        Get
            ' The mass search sends this value to CotisationCollection.LoadForEdition, so it
            ' decides which records that search asks for.
            Return 20101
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
            Return "Bovins - Appel Cotisation Annuelle"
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
    ''' CType throws InvalidCastException unless the row is an EditHistoFact; the contribution
    ''' returned is the ComplementCotisation of the row's linked invoice.
    ''' </summary>
    Protected Overrides Function LoadEntity(edit As IEditHisto) As Cotisation
        ArgumentNullException.ThrowIfNull(edit)
        Return CType(edit, EditHistoFact).LinkedFacture.ComplementCotisation
    End Function

    ''' <summary>
    ''' After the base handler runs, the groups are chosen from the mode; the Else branch empties
    ''' the list, so unlisted modes print nothing.
    ''' </summary>
    Protected Overrides Sub OnLoadingGroupeDocuments(e As LoadingGroupeDocumentsEventArgs(Of Cotisation))
        MyBase.OnLoadingGroupeDocuments(e)
        ArgumentNullException.ThrowIfNull(e)

        ' Example: a first take for 2013 adds the bovine letter group and then the bovine direct
        ' debit notice group, whereas a first take for 2009 adds only the letter group.
        If e.Mode = ModeEditionDocument.PremierePrise Or e.Mode = ModeEditionDocument.RePrise Then
            e.Groupes.Add(New Grp_CotisationBovine(Services, Annee))

            If Annee >= 2010 Then
                e.Groupes.Add(New Grp_AvisPrelevementAuto_CotisationBovin(Services, Annee))
            End If

        ElseIf e.Mode = ModeEditionDocument.PremierRappel Or e.Mode = ModeEditionDocument.DeuxiemeRappel Then
            ' The same reminder group serves both reminder modes and is also used by the flat-rate
            ' bovine mailing.
            e.Groupes.Add(New Grp_CotisationBovine_Rappel(Services, Annee))
        Else
            e.Groupes.Clear()
        End If
    End Sub

    Protected Overrides Sub PromptUserBeforePrinterChoice(mode As ModeEditionDocument)
        ' For 2010 the duplex warning is limited to modes other than first take and retake; from
        ' 2011 on it shows in every mode: a 2010 first take shows nothing, a 2010 reminder or a
        ' 2012 first take shows it, and 2009 never does.
        If Annee = 2010 And (mode <> ModeEditionDocument.PremierePrise And mode <> ModeEditionDocument.RePrise) Then
            UserMessage.MessageWarning("ATTENTION !", "Pour r�aliser cette impression, veuillez choisir une imprimante configur�e en Recto/Verso")
        ElseIf Annee > 2010 Then
            UserMessage.MessageWarning("ATTENTION !", "Pour r�aliser cette impression, veuillez choisir une imprimante configur�e en Recto/Verso")

        End If

        ' The base method is called after the warning, whichever branch ran.
        MyBase.PromptUserBeforePrinterChoice(mode)
    End Sub

    Public Overrides ReadOnly Property Annees As AnneeCollection
        Get
            ' The selectable years come from Annee.GetAnnees called with 2009 and 2013.
            Return Annee.GetAnnees(2009, 2013)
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
    ''' Shows a wait cursor and a search status, hands the loaded list to
    ''' InternalRechercheMasseResult, then restores the cursor and clears every status message;
    ''' typeCotis must not be Nothing.
    ''' </summary>
    Public Sub RechercheEditMasse(maxRecords As Integer, typeCotis As TypeCotisation, dept As Departement, mode As ModeRechercheMasse, estAdherantHcp As Boolean, estAdherantCpl As Boolean, estAdherantCpv As Boolean, estAdherantCplv As Boolean) Implements IEditionMasseCotisationElevage.RechercheEditMasse
        ArgumentNullException.ThrowIfNull(typeCotis)

        Me.ParentCursorSetHourglass()
        Me.ParentStatusSetInfo(FormIcons.Loupe, "Recherche des cotisations restant � �diter en masse ...")

        ' The membership flags are passed as Cpl, Cpv, Hcp, Cplv, which differs from this method's
        ' parameter order; keep each flag aligned with its LoadForEdition parameter when changing
        ' either signature.
        Dim lst As CotisationCollection = CotisationCollection.LoadForEdition(maxRecords, Me.CodeModele, typeCotis, dept, mode, estAdherantCpl, estAdherantCpv, estAdherantHcp, estAdherantCplv)
        Me.InternalRechercheMasseResult(lst)

        Me.ParentCursorSetDefaut()
        Me.ParentResetAllStatusInfo()
    End Sub

#End Region

#Region "Impl�mentation de ISuiviReponse"

    ''' <summary>
    ''' The response code and the department are forwarded unchanged to the base class, which does
    ''' the tracking work.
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
    ''' Reminder searches and adding or removing reminder history rows are all forwarded to the base
    ''' class without checks here.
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
