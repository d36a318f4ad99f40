' Builds one Word letter per Cotisation that calls for a flat-rate bovine contribution, for the
' year 2009 or 2010. The year and model number are fixed at construction and read by every
' override. The template path picked in OnLoadingDocuments, the title in Description and the
' writer chosen in OnDocumentBeginWriteData therefore always agree. The 2009 layout has two
' templates, and each fills only the herds of its own department group. The 2010 layout has a
' single template and adds numbered follow-up paragraphs, chosen from the billing type, the
' department, the amount and the direct-debit enrolments.
Imports System.IO
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports GallaTor.Office
Imports GallaTor.Extensions
Imports GallaTor.Objets.Core



Namespace Editions.Documents.Quarelia

    Friend NotInheritable Class Doc_Lettre_Cotis_Bovine_Quarelia_Forfait
        Inherits LordarenWordDocument(Of Cotisation)

        ''' <summary>
        ''' Compared with the integers 2009 and 2010. Any other year gets the error title, no
        ''' template path and no data written.
        ''' </summary>
        Private ReadOnly _Annee As Annee
        ''' <summary>
        ''' Used only for 2009, where Document1 and Document2 pick both the template and the herds
        ''' written. The 2010 branches never read it.
        ''' </summary>
        Private ReadOnly _NumModele As NumeroModeleDocument

        ''' <summary>
        ''' Passes NumeroModeleDocument.Aucun. This is enough for 2010. For 2009 it matches neither
        ''' model, so Description returns the error text, no template is set and every contribution
        ''' is cancelled in Write2009.
        ''' </summary>
        Public Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal annee As Annee)
            Me.New(services, nombreExemplaires, annee, NumeroModeleDocument.Aucun)
        End Sub
        Public Sub New(ByVal services As IServiceProvider, ByVal nombreExemplaires As Integer, ByVal annee As Annee, ByVal numModele As NumeroModeleDocument)
            MyBase.New(services, nombreExemplaires)
            ArgumentNullException.ThrowIfNull(annee, NameOf(annee))
            Me._Annee = annee
            Me._NumModele = numModele
        End Sub


        Public Overrides ReadOnly Property Description() As String
            Get
                ' The same year and model tests as OnLoadingDocuments. Any unsupported pair falls
                ' through to "!! ERROR !!" instead of throwing.
                If Me._Annee = 2009 Then
                    If Me._NumModele = NumeroModeleDocument.Document1 Then
                        Return "67 - Lettre - Appel Cotisation Bovine Forfaitaire - Ann�e {0}".ToFormatInvariant(Me._Annee.Notation4Chiffres)
                    ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then
                        Return "68 - Lettre - Appel Cotisation Bovine Forfaitaire - Ann�e {0}".ToFormatInvariant(Me._Annee.Notation4Chiffres)
                    Else
                        Return "!! ERROR !!"
                    End If
                ElseIf Me._Annee = 2010 Then
                    Return "Lettre - Appel Cotisation Bovine Forfaitaire - Ann�e {0}".ToFormatInvariant(Me._Annee.Notation4Chiffres)
                Else
                    Return "!! ERROR !!"
                End If
            End Get
        End Property


        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The template sits under a "Cotisation" folder below ModeleDirectory, in a subfolder
            ' named after the year. When no branch matches, e.ModeleFileName is left as the base
            ' class set it.
            Dim dossierCotisation As String = Path.Combine(Me.ModeleDirectory.FullName, "Cotisation")
            If Me._Annee = 2009 Then
                If Me._NumModele = NumeroModeleDocument.Document1 Then
                    e.ModeleFileName = Path.Combine(dossierCotisation, "2009", "COTIS_DALROLOR_FORFAIT_67_Courrier 2009.doc")
                ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then
                    e.ModeleFileName = Path.Combine(dossierCotisation, "2009", "COTIS_DALROLOR_FORFAIT_68_Courrier 2009.doc")
                End If
            ElseIf Me._Annee = 2010 Then
                e.ModeleFileName = Path.Combine(dossierCotisation, "2010", "COTIS_DALROLOR_FORFAIT_Courrier 2010.doc")
            End If
        End Sub


        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Facturation.Objets.Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))
            ' A replay at the recorded date and time writes nothing. The document is cancelled and marked
            ' handled.
            If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                e.Cancel = True
                e.Handled = True
                Return
            End If

            ' Handled is set only when a year writer ran, so for any other year the base handling
            ' stays in force.
            If Me._Annee = 2009 Then
                Write2009(e)
                e.Handled = True
            ElseIf Me._Annee = 2010 Then
                Write2010(e)
                e.Handled = True
            End If
        End Sub
        ''' <summary>
        ''' Instance method because it reads _NumModele. Write2010 needs no instance state and is
        ''' Shared.
        ''' </summary>
        Private Sub Write2009(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            Dim cotis As Cotisation = e.DataEntity
            Dim fac As Facture = cotis.Facture
            Dim adrCourrier As GallaTor.Domain.Entities.IAdresse = cotis.Tiers.AdresseCourrier
            Dim v_strChpt As String = fac.Tiers.FormattedNumeroTiers

            ' The department is worked out from the herd number, not from the mailing address.
            Dim deptEleveur As Departement = cotis.NumeroTiers.ToDepartement()

            ' Model Document1 serves department 67 herds and model Document2 serves all others. A
            ' contribution that does not match the model is cancelled, so each model run prints
            ' only its own department.
            If (deptEleveur = Departement.Bas_Rhin AndAlso Me._NumModele = NumeroModeleDocument.Document1) OrElse (deptEleveur <> Departement.Bas_Rhin AndAlso Me._NumModele = NumeroModeleDocument.Document2) Then
                With e.Document
                    If e.ModeEdition = ModeEditionDocument.Reedition Then
                        ' On a reissue the date printed is the one recorded in the edit history,
                        ' so a reprint shows the original date instead of today's.
                        .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                    Else
                        .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString())
                    End If
                    .FormFieldSetValue("Cheptel", v_strChpt)
                    .FormFieldSetValue("NomEleveur", adrCourrier.Destinataire1)
                    .FormFieldSetValue("Adresse", adrCourrier.AdresseSeuleFormatted.ToPrintString())
                    .FormFieldSetValue("CPVille", adrCourrier.CodePostalCommune)
                    .FormFieldSetValue("DtLimite", fac.DateLimitePaiement.ToShortDateString())
                End With
            Else
                ' Only Cancel is set here. OnDocumentBeginWriteData still marks the event handled
                ' after this returns.
                e.Cancel = True
            End If

        End Sub
        ''' <summary>
        ''' Writes the same address fields as Write2009 but no payment-deadline field. The deadline
        ''' goes into the LibelleAppelCotis sentence instead. It then builds up to two numbered
        ''' extra paragraphs and places them in the Complement1/Complement2 fields.
        ''' </summary>
        Private Shared Sub Write2010(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            Dim cotis As Cotisation = e.DataEntity
            Dim fac As Facture = cotis.Facture
            Dim adrCourrier As GallaTor.Domain.Entities.IAdresse = cotis.Tiers.AdresseCourrier
            Dim v_strChpt As String = fac.Tiers.FormattedNumeroTiers

            Dim deptEleveur As Departement = cotis.NumeroTiers.ToDepartement()

            ' Ecriture des champs
            With e.Document
                If e.ModeEdition = ModeEditionDocument.Reedition Then
                    .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                Else
                    .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString())
                End If
                .FormFieldSetValue("Cheptel", v_strChpt)
                .FormFieldSetValue("NomEleveur", adrCourrier.Destinataire1)
                .FormFieldSetValue("Adresse", adrCourrier.AdresseSeuleFormatted.ToPrintString())
                .FormFieldSetValue("CPVille", adrCourrier.CodePostalCommune)

                ' Gestion des complements
                Dim compteurComplement As Integer = 4
                Dim LibelleAppelCotisation As String = String.Empty
                Dim complement1 As String
                Dim complement2 As String
                Dim complement2Suite As String
                ' "F" puts the payment deadline in the sentence, and "P" puts the debit date of
                ' the billing request. Any other type writes an empty sentence.
                If cotis.TypeFacture = "F" Then
                    LibelleAppelCotisation = "L�appel de cotisation bovine 2010, � r�gler avant le {0}, sur lequel les modifications suivantes ont �t� apport�es par rapport � l�an dernier :".ToFormatInvariant(fac.DateLimitePaiement.ToShortDateString())
                ElseIf cotis.TypeFacture = "P" Then
                    LibelleAppelCotisation = "L'avis de pr�l�vement de votre cotisation bovine 2010, dont la somme sera pr�lev�e sur votre compte le {0} et sur lequel les modifications suivantes ont �t� apport�es par rapport � l�an dernier :".ToFormatInvariant(fac.DemandeFacturation.DateReglement.ToShortDateString())
                End If

                .FormFieldSetValue("LibelleAppelCotis", LibelleAppelCotisation)

                complement1 = String.Empty
                If deptEleveur = Departement.Bas_Rhin Then
                    ' Only herds in the Bas_Rhin department get the " - INT" marker or the
                    ' herd-book paragraph. Electronic-notification members get the marker instead
                    ' of the paragraph, and everyone else gets an empty marker.
                    If cotis.AdherantNotificationElectronique Then
                        .FormFieldSetValue("EstInternet", " - INT")
                        complement1 = String.Empty
                    Else
                        .FormFieldSetValue("EstInternet", String.Empty)
                        complement1 = ("{0}." & vbTab & "Votre livre des bovins pour 2009.").ToFormatInvariant(compteurComplement)
                        compteurComplement += 1
                    End If
                Else
                    .FormFieldSetValue("EstInternet", String.Empty)
                End If

                ' Starts True and becomes False as soon as one active enrolment has the same
                ' CodeOrganisme as the contribution. True therefore means no matching active
                ' enrolment was found.
                Dim adhesionPrelAuto As Boolean = True
                complement2 = String.Empty
                complement2Suite = String.Empty
                ' Invoices already paid by debit get no complement2 at all.
                If Not fac.EstPrelevement Then
                    ' Recup�ration des adh�sions
                    Dim adhesions As AdhesionPrelAutoCollection = AdhesionPrelAutoCollection.Load(cotis.Tiers)
                    If adhesions IsNot Nothing OrElse adhesions.Count > 0 Then
                        For Each adhesion As AdhesionPrelAuto In adhesions
                            If adhesion.EstActif And adhesion.CodeOrganisme = cotis.CodeOrganisme Then
                                adhesionPrelAuto = False
                                Exit For
                            End If
                        Next
                    End If

                    If adhesionPrelAuto Then
                        ' The debit-authorisation offer is made only when the invoice's Net.Ttc()
                        ' is at least 100. For example, 99.99 leaves both texts empty and 100.00
                        ' produces the offer.
                        If fac.Net.Ttc() >= 100 Then
                            ' On demande l'autorisation de pr�l�vement automatique
                            complement2 = ("{1}." & vbTab & "Une autorisation de pr�l�vement, � retourner � la place de votre r�glement avant le {0}, si vous souhaitez b�n�ficier de ce mode de paiement et de ses avantages (remise de 3 % sur votre cotisation).").ToFormatInvariant(fac.DateLimitePaiement.ToShortDateString(), compteurComplement)
                            complement2Suite = String.Empty
                        Else
                            ' On ne notifie rien
                            complement2 = String.Empty
                            complement2Suite = String.Empty
                        End If
                    Else
                        ' Reached when a matching active enrolment exists. The text is split so
                        ' that its second half goes into the "B" field under the first.
                        complement2 = ("{0}." & vbTab & "A l'automne 2009, vous avez choisi de ne pas demander l'extension du pr�l�vement automatique � l'Identification Bovine. Vous pouvez n�anmoins revenir sur votre choix et b�n�ficier du pr�l�vement automatique").ToFormatInvariant(compteurComplement)
                        ' The contact deadline is 15 days before the payment deadline, taken from
                        ' AddDays(-15) on DateLimitePaiement.
                        complement2Suite = "et de la remise de 3 % sur cette cotisation. Si tel est le cas, merci de nous contacter au 01.23.45.67.89 avant le {0}.".ToFormatInvariant(fac.DateLimitePaiement.AddDays(-15).ToShortDateString())
                    End If
                End If

                ' Prise en compte avec les differents cas de figures possibles ( 1 complements, pas de complements ...)
                If Not String.IsNullOrEmpty(complement1) And Not String.IsNullOrEmpty(complement2) Then
                    .FormFieldSetValue("Complement1A", complement1)
                    .FormFieldSetValue("Complement1B", String.Empty)
                    .FormFieldSetValue("Complement2A", complement2)
                    .FormFieldSetValue("Complement2B", complement2Suite)
                ElseIf String.IsNullOrEmpty(complement1) And Not String.IsNullOrEmpty(complement2) Then
                    .FormFieldSetValue("Complement1A", complement2)
                    .FormFieldSetValue("Complement1B", complement2Suite)
                    .FormFieldSetValue("Complement2A", String.Empty)
                    .FormFieldSetValue("Complement2B", String.Empty)
                ElseIf Not String.IsNullOrEmpty(complement1) And String.IsNullOrEmpty(complement2) Then
                    .FormFieldSetValue("Complement1A", complement1)
                    .FormFieldSetValue("Complement1B", String.Empty)
                    .FormFieldSetValue("Complement2A", String.Empty)
                    .FormFieldSetValue("Complement2B", String.Empty)
                ElseIf String.IsNullOrEmpty(complement1) And String.IsNullOrEmpty(complement2) Then
                    .FormFieldSetValue("Complement1A", String.Empty)
                    .FormFieldSetValue("Complement1B", String.Empty)
                    .FormFieldSetValue("Complement2A", String.Empty)
                    .FormFieldSetValue("Complement2B", String.Empty)
                End If

            End With
        End Sub


        ''' <summary>
        ''' Nothing is cleared here. The event is only marked handled after the base call, so the
        ''' base reset does not run its own handling on top.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Facturation.Objets.Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True
        End Sub

    End Class

End Namespace
