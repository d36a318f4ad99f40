' Builds the annual bovine contribution-call group. The constructor chooses, by year, which
' letter, recap, call and payment documents to register, and throws for any year outside the five
' handled cases. The remaining overrides give the model code, title, AppelCotisation type and year
' span, and make the group re-editable and visible in the list. The span returned by Annees has to
' stay in step with the Select Case branches, because a listed year with no branch fails at
' construction.
Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Extensions

Namespace Editions.GroupeDocuments.Quarelia
    <System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Grp_CotisationBovine
        Inherits GrpBaseCotisation

        Public Sub New(services As IServiceProvider, annee As Annee)

            MyBase.New(annee)

            ' The cases compare annee with plain integer literals, so this relies on Annee
            ' comparing as its four-digit year. For example, 2010 registers seven documents, 2011
            ' two, 2012 and 2013 three each, and 2009 ten.
            Select Case annee
                Case 2009

                    ' For 2009, numbered model variants are used: four letters (Document1 to
                    ' Document4), then four recaps, then two calls, added in that order.
                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document2)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document3)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document4)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document2)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document3)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document4)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Document1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Document2)
                        Me.AddDocument(doc)
                    End Using

                Case 2010


                    ' From 2010 on, the letter and the recap take no model number. The call uses
                    ' Document3, and it is followed by the four Doc_Cotis_* documents, which are
                    ' built without a year.
                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Document3)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Cotis_ModaliteChequeVirement(services, 1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Cotis_ModalitePrelevementAuto(services, 1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Cotis_AdhesionPrelevementAuto(services, 1)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_Cotis_DemandeAutorisationPrelevementAuto(services, 1)
                        Me.AddDocument(doc)
                    End Using

                Case 2011

                    ' For 2011 the recap and the payment documents are dropped. The call passes
                    ' NumeroModeleDocument.Aucun rather than a numbered variant.
                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Aucun)
                        Me.AddDocument(doc)
                    End Using

                Case 2012

                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    ' 2012 and 2013 build identical sets: the letter, then
                    ' Doc_DetailRefacturationBoucleElecBovin, then the call with Aucun.
                    Using doc As New Doc_DetailRefacturationBoucleElecBovin(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Aucun)
                        Me.AddDocument(doc)
                    End Using

                Case 2013

                    Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_DetailRefacturationBoucleElecBovin(services, 1, annee)
                        Me.AddDocument(doc)
                    End Using

                    Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Aucun)
                        Me.AddDocument(doc)
                    End Using

                Case Else
                    ' Any year without a branch, such as 2008 or 2014, ends construction with
                    ' InvalidOperationException. The message fills its {0} slot with
                    ' annee.Notation4Chiffres through ToFormatInvariant.
                    Throw New InvalidOperationException("L'ann�e {0} n'est pas g�r�e dans les appels de cotisation bovine.".ToFormatInvariant(annee.Notation4Chiffres))
            End Select
        End Sub

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 20101
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Bovins - Appel Cotisation Annuelle"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                Return TypeDocEdit.AppelCotisation
            End Get
        End Property

        Public Overrides ReadOnly Property Annees As GallaTor.Objets.References.AnneeCollection
            Get
                ' Keep these bounds aligned with the Select Case above, because a year offered
                ' here without a branch would throw in the constructor.
                Return Annee.GetAnnees(2009, 2013)
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList As Boolean
            Get
                ' True, unlike the Quarelia avis and receipt bases, so this group is the one that
                ' appears in the list.
                Return True
            End Get
        End Property


        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property
    End Class
End Namespace
