Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.EvteLor
''' <summary>
''' Reminder group for the ATM chair fee. It holds a document only when built for 2010.
''' </summary>
<Global.System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Friend NotInheritable Class Grp_CotisationAtmVolailleChair_Rappel : Inherits GrpBaseCotisation

#Region "Constructeur"
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un provider de services.</param>
	''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si l'ann�e est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		MyBase.New(annee)
		' Any other year leaves the group empty. Annees offers only 2010, so other years are not
		' listed.
		If annee = 2010 Then
			' Model Document1 sets this layout apart from the label groups, which build the same
			' document class with Document2.
			Using doc As New Documents.EvteLor.Doc_AppelCotisationCotisationAtmVolaille(services, 1, annee, NumeroModeleDocument.Document1)
				' The document is disposed when the Using block ends, right after AddDocument
				' returns.
				MyBase.AddDocument(doc)
			End Using
		End If
	End Sub
#End Region

#Region "Implémentation de GrpBaseRecouvrability"
	Public Overrides ReadOnly Property CodeModele As Integer
		Get
			Return 30101
		End Get
	End Property
	Public Overrides ReadOnly Property Titre As String
		Get
			Return "Volailles - Cotisation ATM Chair - Rappel"
		End Get
	End Property
	Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
		Get
			Return TypeDocEdit.AppelCotisation
		End Get
	End Property
#End Region

#Region "Implémentation de GrpBaseList"
	Public Overrides ReadOnly Property Annees As AnneeCollection
		Get
			Return Annee.GetAnnees(2010, 2010)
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
			Return Global.Lordaren.Elevage.QuareliaGlobals.EvteLor
		End Get
	End Property

End Class
End Namespace
