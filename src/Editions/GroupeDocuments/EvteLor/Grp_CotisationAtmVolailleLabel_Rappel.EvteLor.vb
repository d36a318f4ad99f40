' Defines the reminder for the EvteLor poultry ATM label levy call, limited to 2010. The
' constructor always passes the year to the base class but adds the levy-call document only when
' the year equals 2010. For any other year the group is built with no documents. It shares model
' code 30102 and model Document2 with the non-reminder label group, and only the title differs.
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.EvteLor
<Global.System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
<Global.System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
Friend NotInheritable Class Grp_CotisationAtmVolailleLabel_Rappel : Inherits GrpBaseCotisation

#Region "Constructeur"
	''' <summary>
	''' Cr�e une nouvelle instance du groupe de documents.
	''' </summary>
	''' <param name="services">Un provider de services.</param>
	''' <param name="annee">R�f�rence � l'ann�e d'�dition.</param>
	''' <exception cref="ArgumentNullException">Si l'ann�e est <see langword="Nothing"/>.</exception>
	Public Sub New(services As IServiceProvider, annee As Annee)
		MyBase.New(annee)
		' A 2011 year, for example, fails this test and leaves the group empty, and Annees below
		' offers only 2010.
		If annee = 2010 Then
			' Document2 is also the model passed by the label group, while the chair reminder
			' passes Document1 to the same class.
			Using doc As New Documents.EvteLor.Doc_AppelCotisationCotisationAtmVolaille(services, 1, annee, NumeroModeleDocument.Document2)
				MyBase.AddDocument(doc)
			End Using
		End If
	End Sub
#End Region

#Region "Implémentation de GrpBaseRecouvrability"
	Public Overrides ReadOnly Property CodeModele As Integer
		Get
			Return 30102
		End Get
	End Property
	Public Overrides ReadOnly Property Titre As String
		Get
			Return "Volailles - Cotisation ATM Label - Rappel"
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
