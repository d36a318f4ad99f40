Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Extensions

Namespace Editions.GroupeDocuments.Quarelia
    ''' <summary>
    ''' The reminder set shares its base class, document type and organisation code with the Forfait
    ''' set, but uses model code 20101 and covers 2009 to 2013.
    ''' </summary>
    <System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Grp_CotisationBovine_Rappel
        Inherits GrpBaseCotisation

        ''' <summary>
        ''' Reminder set. 2009 gets reminder-letter variants 1 and 2 and then calls 1 and 2. Later
        ''' years use variant 0 of both.
        ''' </summary>
        Public Sub New(services As IServiceProvider, an As Annee)
            ' MyBase.New runs before the year is checked, so a year that reaches Case Else has
            ' already passed through the base constructor when the exception is thrown.
            MyBase.New(an)
            ' The cases are integer literals, so the Annee value must match them as an Integer.
            Select Case an
                Case 2009

                    ' Unlike the Forfait set, 2009 here adds no recap document, only letters and
                    ' calls.
                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia_Rappel(services, 1, an, NumeroModeleDocument.Document1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia_Rappel(services, 1, an, NumeroModeleDocument.Document2)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, an, NumeroModeleDocument.Document1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, an, NumeroModeleDocument.Document2)
                        Me.AddDocument(doc)
                    End Using

                ' 2010 to 2013 share one layout. A new year needs its own Case here as well as a
                ' wider range in Annees.
                Case 2010, 2011, 2012, 2013
                    ' NumeroModeleDocument.Aucun is passed explicitly here, where the Forfait
                    ' set's 2010 letter omits the variant argument.
                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia_Rappel(services, 1, an, NumeroModeleDocument.Aucun)
                        Me.AddDocument(doc)
                    End Using

                    ' The call uses the same Aucun variant as the letter, giving two documents per
                    ' year from 2010 to 2013.
                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, an, NumeroModeleDocument.Aucun)
                        Me.AddDocument(doc)
                    End Using

                ' A year outside 2009 to 2013 throws, so every year in Annees must be handled
                ' above.
                Case Else
                    ' The year's Notation4Chiffres fills the {0} placeholder in the message.
                    Throw New InvalidOperationException("L'ann�e {0} n'est pas g�r�e dans les rappels de cotisation bovine.".ToFormatInvariant(an.Notation4Chiffres))
            End Select

        End Sub

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                ' Same model code 20101 as Grp_CotisationBovine. The two sets differ in title and
                ' documents.
                Return 20101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Bovins - Appel Cotisation Annuelle - Rappel"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                Return TypeDocEdit.AppelCotisation
            End Get
        End Property

        Public Overrides ReadOnly Property Annees As GallaTor.Objets.References.AnneeCollection
            Get
                ' The bounds 2009 and 2013 match the cases above, so every listed year reaches a
                ' branch that adds documents.
                Return Annee.GetAnnees(2009, 2013)
            End Get
        End Property

        ''' <summary>
        ''' Reissue is enabled, as for the Forfait set.
        ''' </summary>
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

        ''' <summary>
        ''' The organisation code matches the Forfait set's.
        ''' </summary>
        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property
    End Class
End Namespace
