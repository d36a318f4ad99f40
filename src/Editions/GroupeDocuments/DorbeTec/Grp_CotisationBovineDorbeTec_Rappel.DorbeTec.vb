Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions
Imports Lordaren.Facturation.Editions.Documents.DorbeTec
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.DorbeTec
''' <summary>
''' Reminder counterpart of the bovine GDS fee group. It has the same documents, code, type and
''' years, and only Titre differs.
''' </summary>
<Global.System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Friend NotInheritable Class Grp_CotisationBovineDorbeTec_Rappel : Inherits GrpBaseCotisation

#Region "Constructeur"
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un provider de services.</param>
	''' <param name="an">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si l'ann�e est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, an As Annee)
		MyBase.New(an)
		' Built exactly as in the fee group: main call first, optional-fee document second, for
		' every year.
		Using doc As New Doc_AppelCotisation_DorbeTec(services, 1)
			MyBase.AddDocument(doc)
		End Using
		Using docFacultatif As New Doc_AppelCotisation_DorbeTec_Facultatif(services, 1)
			MyBase.AddDocument(docFacultatif)
		End Using
	End Sub
#End Region

#Region "Impl�mentation de GrpBaseRecouvrability"
	Public Overrides ReadOnly Property CodeModele As Integer
		Get
			' Shared with the bovine fee group, so CodeModele alone does not separate fee from
			' reminder.
			Return 50101
		End Get
	End Property
	Public Overrides ReadOnly Property Titre As String
		Get
			Return "Bovins - Cotisation GDS - Rappel"
		End Get
	End Property
	Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
		Get
			' Same levy-call type as the bovine fee group.
			Return TypeDocEdit.AppelCotisation
		End Get
	End Property
#End Region

#Region "Impl�mentation de GrpBaseList"
	Public Overrides ReadOnly Property Annees As AnneeCollection
		Get
			' D�but en 2015 car le 3e nouveau mod�le AdElevage + Doc_AppelCotisation_DorbeTec_Facultatif (185)
			Return Annee.GetAnnees(2015)
		End Get
	End Property
	Public Overrides ReadOnly Property HasReedition As Boolean
		Get
			Return True
		End Get
	End Property
	Public Overrides ReadOnly Property ShowInList As Boolean
		Get
			Return True
		End Get
	End Property
#End Region

	Public Overrides ReadOnly Property CodeOrganisme As String
		Get
			Return Global.Lordaren.Elevage.QuareliaGlobals.DorbeTec
		End Get
	End Property

End Class
End Namespace
