Imports Lordaren.Elevage
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References

Namespace Editions.GroupeDocuments.Quarelia
    ''' <summary>
    ''' Same platform-analyzer annotations as Grp_CotisationBovine. There is no run-time check.
    ''' </summary>
    <System.Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <System.Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Grp_CotisationBovineForfait
        Inherits GrpBaseCotisation

        ''' <summary>
        ''' The year is compared directly with the integers 2009 and 2010, so the Annee value must
        ''' compare equal to a plain Integer for either branch to run.
        ''' </summary>
        Public Sub New(services As IServiceProvider, annee As Annee)
            ' The base constructor receives the year before any document is built, so the base
            ' holds it while the documents below are added.
            MyBase.New(annee)
            ' Only 2009 and 2010 add documents. Any other year leaves the set empty without
            ' raising an error, unlike Grp_CotisationBovine.
            If annee = 2009 Then


                ' 2009 uses Forfait letter variants 1 and 2, then summary variant 5 before variant
                ' 4, then calls 1 and 2.
                Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia_Forfait(services, 1, annee, NumeroModeleDocument.Document1)
                    ' Each Using disposes its document as soon as AddDocument returns, so the set
                    ' relies on AddDocument not needing that instance afterwards.
                    Me.AddDocument(doc)
                End Using

                Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia_Forfait(services, 1, annee, NumeroModeleDocument.Document2)
                    Me.AddDocument(doc)
                End Using

                ' The recap goes in twice with different model variants, Document5 and then
                ' Document4, both for the same year.
                Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document5)
                    Me.AddDocument(doc)
                End Using

                Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee, NumeroModeleDocument.Document4)
                    Me.AddDocument(doc)
                End Using

                ' The call documents reuse variants Document1 and Document2, the same numbers as
                ' the two letters above but of a different document class.
                Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Document1)
                    Me.AddDocument(doc)
                End Using

                Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Document2)
                    Me.AddDocument(doc)
                End Using
            ElseIf annee = 2010 Then

                ' 2010 follows the Grp_CotisationBovine layout for that year, with the Forfait
                ' letter in place of the standard letter and the same four payment forms after
                ' call variant 3.
                Using doc As New Doc_Lettre_Cotis_Bovine_Quarelia_Forfait(services, 1, annee)
                    ' In 2010 the letter is built without a model variant argument, unlike the two
                    ' explicit variants used in 2009.
                    Me.AddDocument(doc)
                End Using


                ' Only one recap is added for 2010, again with no variant argument.
                Using doc As New Doc_Recap_Cotis_Bovine_Quarelia(services, 1, annee)
                    Me.AddDocument(doc)
                End Using


                ' The single 2010 call uses variant Document3, not the 1 and 2 pair used in 2009.
                Using doc As New Doc_AppelCotisationQuarelia(services, 1, annee, NumeroModeleDocument.Document3)
                    Me.AddDocument(doc)
                End Using

                ' The payment-form documents take no year, so these four are built the same way
                ' whatever year reaches this branch.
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
            End If
        End Sub

        ''' <summary>
        ''' Model code 20102 separates this set from the reminder set, which returns 20101.
        ''' </summary>
        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return 20102
            End Get
        End Property

        ''' <summary>
        ''' The "(Forfait)" suffix is what tells this set apart from the others by title.
        ''' </summary>
        Public Overrides ReadOnly Property Titre As String
            Get
                Return "Bovins - Appel Cotisation Annuelle (Forfait)"
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                Return TypeDocEdit.AppelCotisation
            End Get
        End Property

        ''' <summary>
        ''' Widening this range without adding a branch to the constructor would give the new year
        ''' an empty set, since the constructor raises no error.
        ''' </summary>
        Public Overrides ReadOnly Property Annees As GallaTor.Objets.References.AnneeCollection
            Get
                ' This range is narrower than the other sets: only 2009 and 2010, the two years
                ' the constructor fills.
                Return Annee.GetAnnees(2009, 2010)
            End Get
        End Property

        ''' <summary>
        ''' Reissue is enabled for this set.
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
        ''' Returns the same organisation code as the reminder set.
        ''' </summary>
        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return QuareliaGlobals.ServiceElevageQuarelia
            End Get
        End Property
    End Class
End Namespace
