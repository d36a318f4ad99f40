' Fills a Word letter template that calls one breeder's cattle contribution (a Cotisation), with
' its own template and its own filling routine for each supported year from 2009 to 2013. The
' constructors fix the year and, for 2009 only, a model number. Description and OnLoadingDocuments
' both branch on these two values to give the label and the template path under the "Cotisation"
' model folder. OnDocumentBeginWriteData then sends each write to the routine for that year. Each
' routine reads the Cotisation, its Facture and the tiers' mailing address and sets named form
' fields. In saved-edition mode every write is cancelled before any routine runs, and the 2011 to
' 2013 routines report failure through Handled when no CVO data can be loaded.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports GallaTor
Imports GallaTor.Extensions
Imports GallaTor.Domain.Entities
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports GallaTor.UI.Core
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Statistiques
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia

    ''' <summary>
    ''' Typed on Cotisation, so every write event hands one Cotisation to the year routine as
    ''' e.DataEntity. The year and model chosen when the instance is built apply to every write
    ''' event that this instance handles, and no member changes them afterwards.
    ''' </summary>
    Friend NotInheritable Class Doc_Lettre_Cotis_Bovine_Quarelia
        Inherits LordarenWordDocument(Of Cotisation)

        ' Objets privés.
        ' --------------
        Private ReadOnly _Annee As Annee
        ''' <summary>
        ''' The model number is read only for 2009 and stays Aucun when the three-argument
        ''' constructor is used.
        ''' </summary>
        Private ReadOnly _NumModele As NumeroModeleDocument

        ' Constructeur.
        ' -------------
        Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee)

            ' Passes NumeroModeleDocument.Aucun as the model. That suits 2010 to 2013, whose
            ' branches ignore the model. For 2009 it makes Description return the error label and
            ' leaves the template file name unset, because every 2009 branch tests for a specific
            ' model.
            Me.New(services, nombreExemplaires, annee, NumeroModeleDocument.Aucun)

        End Sub

        ''' <summary>
        ''' The base class receives the service provider and the copy count. This constructor only
        ''' validates and stores the year and the model; the template, the cotisation and its
        ''' invoice are only reached later, through the document events.
        ''' </summary>
        Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee, numModele As NumeroModeleDocument)

            MyBase.New(services, nombreExemplaires)

            ' annee is required, while numModele may be Aucun.
            ArgumentNullException.ThrowIfNull(annee, NameOf(annee))
            ' The year is checked for Nothing before it is stored, because Description,
            ' OnLoadingDocuments and OnDocumentBeginWriteData all compare it with year numbers
            ' without any null test of their own.
            _Annee = annee
            _NumModele = numModele

        End Sub

        ''' <summary>
        ''' For 2009 the label depends on the model number: Document1 and Document2 carry the 67
        ''' prefix and Document3 and Document4 carry 68, which matches the Bas_Rhin versus
        ''' other-department split made in Write2009. Every year from 2010 to 2013 shares one label
        ''' with the four-digit year inserted, so a 2012 instance reads as the generic label
        ''' followed by 2012.
        ''' </summary>
        Public Overrides ReadOnly Property Description As String
            Get
                If _Annee = 2009 Then
                    If _NumModele = NumeroModeleDocument.Document1 Then Return "67 - Lettre - Appel Cotisation Bovine - Ann�e {0} (Avec remise N98)".ToFormatInvariant(_Annee.Notation4Chiffres)
                    If _NumModele = NumeroModeleDocument.Document2 Then Return "67 - Lettre - Appel Cotisation Bovine - Ann�e {0} (Sans remise N98)".ToFormatInvariant(_Annee.Notation4Chiffres)
                    If _NumModele = NumeroModeleDocument.Document3 Then Return "68 - Lettre - Appel Cotisation Bovine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    If _NumModele = NumeroModeleDocument.Document4 Then Return "68 - Lettre - Appel Cotisation Bovine - Ann�e {0} (Sp�cial Veaux de boucherie)".ToFormatInvariant(_Annee.Notation4Chiffres)
                    ' Reached for a 2009 instance whose model is not one of Document1 to
                    ' Document4, such as one built with the three-argument constructor.
                    Return "!! ERROR !!"
                ElseIf 2010 <= _Annee And _Annee <= 2013 Then
                    Return "Lettre - Appel Cotisation Bovine - Ann�e {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                Else
                    ' Years before 2009 or after 2013 end here, and OnLoadingDocuments chooses no
                    ' template for them either.
                    Return "!! ERROR !!"
                End If
            End Get
        End Property

        ''' <summary>
        ''' Chooses the template as ModeleDirectory, then "Cotisation", then the year folder, then
        ''' the file name. When no branch matches, because the year is outside 2009 to 2013 or a
        ''' 2009 instance has a model other than Document1 to Document4, ModeleFileName keeps
        ''' whatever the base handler left in it.
        ''' </summary>
        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)

            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))

            ' The local variable named Path hides the System.IO.Path type inside this method,
            ' which is why every Combine call below is written out in full.
            Dim Path As String = System.IO.Path.Combine(ModeleDirectory.FullName, "Cotisation")

            ' The year 2009 keeps four templates in one year folder, and the model number picks
            ' one of them. The pairing here must stay in step with the pairing in Description and
            ' with the filter in Write2009.
            If Me._Annee = 2009 Then
                If _NumModele = NumeroModeleDocument.Document1 Then
                    e.ModeleFileName = System.IO.Path.Combine(Path, "2009", "COTIS_CRAEL_67_Courrier 2009.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                    e.ModeleFileName = System.IO.Path.Combine(Path, "2009", "COTIS_CRAEL_67_Courrier 2009 sans remise N98.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document3 Then
                    e.ModeleFileName = System.IO.Path.Combine(Path, "2009", "COTIS_CRAEL_68_Courrier 2009.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document4 Then
                    e.ModeleFileName = System.IO.Path.Combine(Path, "2009", "COTIS_CRAEL_68_Courrier 2009 - Veaux boucherie.doc")
                End If
            ElseIf _Annee = 2010 Then
                ' From 2010 on there is a single template per year, so the model number is not
                ' consulted.
                e.ModeleFileName = System.IO.Path.Combine(Path, "2010", "COTIS_CRAEL_Courrier 2010.doc")
            ElseIf _Annee = 2011 Then
                e.ModeleFileName = System.IO.Path.Combine(Path, "2011", "COTIS_CRAEL_Courrier 2011.doc")
            ElseIf _Annee = 2012 Then
                e.ModeleFileName = System.IO.Path.Combine(Path, "2012", "COTIS_CRAEL_Courrier Bovins 2012.doc")
            ElseIf _Annee = 2013 Then
                e.ModeleFileName = System.IO.Path.Combine(Path, "2013", "COTIS_CRAEL_Courrier Bovins 2013.doc")
            End If

        End Sub

        ''' <summary>
        ''' The base handler runs first. In DateHeureEditionEnregistree mode the event is marked
        ''' both cancelled and handled, so no year routine runs. Otherwise Handled is forced to True
        ''' for 2009 and 2010, while 2011 to 2013 pass on their routine's result, which is False
        ''' only when the CVO data could not be loaded. For any other year Handled is left as the
        ''' base handler set it.
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e, NameOf(e))
            ' Cancel stops this document, and Handled tells the base class not to apply any
            ' processing of its own for this event.
            If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                e.Cancel = True
                e.Handled = True
                Exit Sub
            End If

            ' One branch per year with a template. The case values must match the years handled in
            ' OnLoadingDocuments, or a letter would be filled on a template that lacks the
            ' expected fields.
            Select Case Me._Annee
                ' Write2009 is the only instance routine, because it needs _NumModele. Handled is
                ' set to True here even when Write2009 itself cancels the document for a
                ' cotisation that does not fit the model.
                Case 2009 : Call Write2009(e) : e.Handled = True
                Case 2010 : Call Doc_Lettre_Cotis_Bovine_Quarelia.Write2010(e) : e.Handled = True
                Case 2011 : e.Handled = Doc_Lettre_Cotis_Bovine_Quarelia.Write2011(e)
                Case 2012 : e.Handled = Doc_Lettre_Cotis_Bovine_Quarelia.Write2012(e)
                Case 2013 : e.Handled = Doc_Lettre_Cotis_Bovine_Quarelia.Write2013(e)
            End Select

        End Sub

        ''' <summary>
        ''' Each 2009 model serves one group of cotisations, so printing with one model fills only
        ''' the letters that match it. A Bas_Rhin tiers goes to Document1 when AvecRemboursementN98
        ''' is set and to Document2 otherwise. A tiers from any other department goes to Document3
        ''' when AvecNombreBovins is set and to Document4 otherwise. For example, a Bas_Rhin
        ''' cotisation without the N98 refund is cancelled under Document1 and filled under
        ''' Document2.
        ''' </summary>
        Private Sub Write2009(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

            ' Cotisation.
            Dim Cotisation As Cotisation = e.DataEntity
            ' The Facture and the mailing address are read before the model filter below, so they
            ' must be available even for cotisations that end up cancelled.
            Dim Facture As Facture = Cotisation.Facture
            ' Eleveur.
            Dim AdresseCourrier As IAdresse = Cotisation.Tiers.AdresseCourrier
            ' The printed number comes from the invoice's tiers, while the department test below
            ' uses Cotisation.NumeroTiers.
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers

            'Si c'est un exemplaire adh�rent avec 98
            If Cotisation.NumeroTiers.ToDepartement() = Departement.Bas_Rhin Then
                If Cotisation.AvecRemboursementN98 Then
                    ' Each GoTo jumps over the cancel line straight to the filling step, and only
                    ' when the cotisation belongs to the model this instance was built for.
                    If _NumModele = NumeroModeleDocument.Document1 Then GoTo ImprimerCourrier
                Else
                    If _NumModele = NumeroModeleDocument.Document2 Then GoTo ImprimerCourrier
                End If
            ElseIf Cotisation.AvecNombreBovins Then
                If _NumModele = NumeroModeleDocument.Document3 Then GoTo ImprimerCourrier
            Else
                If _NumModele = NumeroModeleDocument.Document4 Then GoTo ImprimerCourrier
            End If
            ' Reached when the cotisation belongs to another model. The document is cancelled and
            ' no field is written.
            e.Cancel = True : Exit Sub
' Past this label the cotisation is known to match the model, and the same five address and date
' fields are filled whichever of the four models is in use.
ImprimerCourrier:
            With e.Document

                If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                    ' In saved-edition mode the stored edition date is printed; otherwise today's
                    ' date is printed. Both use the current culture's short date format.
                    Call .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                Else
                    Call .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
                End If

                Call .FormFieldSetValue("Cheptel", NumTiers)           'Numero d'adherent.
                Call .FormFieldSetValue("NomEleveur", AdresseCourrier.Destinataire1)    'Remplacer le nom de l'�leveur.
                Call .FormFieldSetValue("Adresse", AdresseCourrier.AdresseSeuleFormatted.ToPrintString)               'Remplacer l'adresse de l'�leveur.
                Call .FormFieldSetValue("CPVille", AdresseCourrier.CodePostalCommune)               'Remplacer la ville de l'�leveur.
                ' The payment deadline comes from the invoice, not from the cotisation.
                Call .FormFieldSetValue("DtLimite", Facture.DateLimitePaiement.ToShortDateString) 'Remplacer la date limite de reglement.
            End With

        End Sub

        ''' <summary>
        ''' Shared because it needs nothing from the instance. It fills the header, a title sentence
        ''' that depends on the invoice type, and up to two numbered complements: the paper livre
        ''' des bovins notice and a direct-debit paragraph. The complements are packed so that
        ''' whichever block exists always lands in the first pair of fields.
        ''' </summary>
        Private Shared Sub Write2010(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

            ' La cotisation.
            Dim Cotisation As Cotisation = e.DataEntity
            Dim Facture As Facture = Cotisation.Facture
            ' Le destinataire.
            Dim AdresseCourrier As IAdresse = Cotisation.Tiers.AdresseCourrier
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers
            ' The department is worked out from the cotisation's number. It decides both the
            ' Internet marker and whether the paper book item is listed.
            Dim numDpt As Departement = Cotisation.NumeroTiers.ToDepartement()
            ' Le document.
            With e.Document

                If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                    Call .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                Else
                    Call .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
                End If

                Call .FormFieldSetValue("Cheptel", NumTiers)
                Call .FormFieldSetValue("NomEleveur", AdresseCourrier.Destinataire1)
                Call .FormFieldSetValue("Adresse", AdresseCourrier.AdresseSeuleFormatted.ToPrintString)
                Call .FormFieldSetValue("CPVille", AdresseCourrier.CodePostalCommune)

                ' Paragraphe premier alin�a.
                Dim Index As Integer = 4
                Dim LibelleAppelCotis As String = String.Empty
                ' TypeFacture "F" quotes the payment deadline and "P" quotes the debit date from
                ' DemandeFacturation. Any other code leaves the title empty, and that empty string
                ' is still written to the field.
                If Cotisation.TypeFacture = "F" Then
                    LibelleAppelCotis = "L�appel de cotisation bovine 2010, � r�gler avant le {0}, sur lequel les modifications suivantes ont �t� apport�es par rapport � l�an dernier :".ToFormatInvariant(Facture.DateLimitePaiement.ToShortDateString())
                ElseIf Cotisation.TypeFacture = "P" Then
                    LibelleAppelCotis = "L'avis de pr�l�vement de votre cotisation bovine 2010, dont la somme sera pr�lev�e sur votre compte le {0} et sur lequel les modifications suivantes ont �t� apport�es par rapport � l�an dernier :".ToFormatInvariant(Facture.DemandeFacturation.DateReglement.ToShortDateString)
                End If
                Call .FormFieldSetValue("LibelleAppelCotis", LibelleAppelCotis)

                ' Paragraphe suppression envoi papier.
                Dim InfoEnvoi As String = String.Empty
                ' Complement numbering starts at 4. Only a Bas_Rhin tiers without electronic
                ' notification gets the book item, which takes number 4 and pushes the
                ' direct-debit item to 5. A Bas_Rhin tiers with electronic notification gets the "
                ' - INT" marker and no book item.
                If numDpt = Departement.Bas_Rhin Then
                    If Cotisation.AdherantNotificationElectronique Then
                        Call .FormFieldSetValue("EstInternet", " - INT")
                        InfoEnvoi = String.Empty
                    Else
                        Call .FormFieldSetValue("EstInternet", String.Empty)
                        InfoEnvoi = ("{0}." & vbTab & "Votre livre des bovins pour 2009.").ToFormatInvariant(Index)
                        Index += 1
                    End If
                Else
                    ' Every other department gets neither the marker nor the book item, so a
                    ' direct-debit item for them is numbered 4.
                    Call .FormFieldSetValue("EstInternet", String.Empty)
                End If

                ' Paragraphe pr�l�vement automatique.
                Dim ProposerRemiseN98 As Boolean = True
                Dim InfoTitrePrel As String = String.Empty
                Dim InfoTextePrel As String = String.Empty
                ' The direct-debit paragraph is only built when the invoice is not already paid by
                ' debit. ProposerRemiseN98 starts True and becomes False when the tiers holds an
                ' active adhesion under the same organisme code as the cotisation.
                If Not Facture.EstPrelevement Then
                    ' When the collection is Nothing or empty, the loop is skipped and the tiers
                    ' is treated as having no direct debit, so the discount offer stays on.
                    Dim Prels As AdhesionPrelAutoCollection = Objets.AdhesionPrelAutoCollection.Load(Cotisation.Tiers)
                    If Prels IsNot Nothing AndAlso Prels.Count > 0 Then
                        For Each Prel As AdhesionPrelAuto In Prels
                            ' The And evaluates both sides, and Exit For stops at the first
                            ' adhesion that is both active and under the matching organisme code;
                            ' later entries are not checked.
                            If Prel.EstActif And Prel.CodeOrganisme = Cotisation.CodeOrganisme Then
                                ProposerRemiseN98 = False : Exit For
                            End If
                        Next
                    End If
                    If ProposerRemiseN98 Then
                        ' The authorisation form is offered only when the invoice's net TTC amount
                        ' is at least 100. An invoice of 99.99 gets no direct-debit item at all,
                        ' while one of exactly 100 gets the offer.
                        If Facture.Net.Ttc >= 100 Then
                            ' In this format string {1} takes the index and {0} takes the
                            ' deadline, the reverse of the other numbered items, so the argument
                            ' order must stay as written.
                            InfoTitrePrel = ("{1}." & vbTab & "Une autorisation de pr�l�vement, � retourner � la place de votre r�glement avant le {0}, si vous souhaitez b�n�ficier de ce mode de paiement et de ses avantages (remise de 3 % sur votre cotisation).").ToFormatInvariant(Facture.DateLimitePaiement.ToShortDateString, Index)
                            InfoTextePrel = String.Empty
                        Else
                            InfoTitrePrel = String.Empty
                            InfoTextePrel = String.Empty
                        End If
                    Else
                        ' A tiers that already has an active direct debit elsewhere gets a
                        ' reminder instead of the form. The contact deadline is 15 days before
                        ' DateLimitePaiement, so a limit of 31 March gives 16 March.
                        InfoTitrePrel = ("{0}." & vbTab & "A l'automne 2009, vous avez choisi de ne pas demander l'extension du pr�l�vement automatique � l'Identification Bovine. Vous pouvez n�anmoins revenir sur votre choix et b�n�ficier du pr�l�vement automatique").ToFormatInvariant(Index)
                        InfoTextePrel = "et de la remise de 3 % sur cette cotisation. Si tel est le cas, merci de nous contacter au 01.99.00.11.11 avant le {0}.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-15).ToShortDateString)
                    End If
                End If

                ' Remplissage des champs.
                ' -------------------------------------------------------------------------------------------------------
                If Not String.IsNullOrEmpty(InfoEnvoi) And Not String.IsNullOrEmpty(InfoTitrePrel) Then
                    ' The four branches cover every combination of a present or absent book item
                    ' and a present or absent debit title, so all four fields are rewritten in
                    ' every case. When only the debit item exists it moves into the Complement1
                    ' fields, which leaves no gap. The book item has no second line, so its B
                    ' field is blanked.
                    Call .FormFieldSetValue("Complement1A", InfoEnvoi)
                    Call .FormFieldSetValue("Complement1B", String.Empty)
                    Call .FormFieldSetValue("Complement2A", InfoTitrePrel)
                    Call .FormFieldSetValue("Complement2B", InfoTextePrel)
                ElseIf String.IsNullOrEmpty(InfoEnvoi) And Not String.IsNullOrEmpty(InfoTitrePrel) Then
                    Call .FormFieldSetValue("Complement1A", InfoTitrePrel)
                    Call .FormFieldSetValue("Complement1B", InfoTextePrel)
                    Call .FormFieldSetValue("Complement2A", String.Empty)
                    Call .FormFieldSetValue("Complement2B", String.Empty)
                ElseIf Not String.IsNullOrEmpty(InfoEnvoi) And String.IsNullOrEmpty(InfoTitrePrel) Then
                    Call .FormFieldSetValue("Complement1A", InfoEnvoi)
                    Call .FormFieldSetValue("Complement1B", String.Empty)
                    Call .FormFieldSetValue("Complement2A", String.Empty)
                    Call .FormFieldSetValue("Complement2B", String.Empty)
                ElseIf String.IsNullOrEmpty(InfoEnvoi) And String.IsNullOrEmpty(InfoTitrePrel) Then
                    Call .FormFieldSetValue("Complement1A", String.Empty)
                    Call .FormFieldSetValue("Complement1B", String.Empty)
                    Call .FormFieldSetValue("Complement2A", String.Empty)
                    Call .FormFieldSetValue("Complement2B", String.Empty)
                End If

            End With

        End Sub

        ''' <summary>
        ''' Extends the 2010 layout with an enclosure note, a table of paper and electronic
        ''' movements, a discount paragraph, a contact line for electronic notification, a CVO table
        ''' from CalculUbe for the previous year, and a department-ordered phone pair. It returns
        ''' False after a critical message when CalculUbe cannot be loaded. Fields set before that
        ''' point stay in the document, and the complement and phone fields are not written.
        ''' </summary>
        Private Shared Function Write2011(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument)) As Boolean

            ' Donn�es de la cotisation.
            Dim Cotisation As Cotisation = e.DataEntity
            Dim Facture As Facture = Cotisation.Facture
            ' The type of the cotisation supplies TauxMinRemiseNotifElectronique, the threshold
            ' used by the discount paragraph below.
            Dim TypeCotis As TypeCotisation = Cotisation.TypeCotisation
            ' Cheptel.
            Dim CalculUbe As CalculUbe = CalculUbe.Load(New Elevage.Objets.Arsoe.IdentifiantCheptel(Cotisation.NumeroTiers), Cotisation.Annee - 1)
            ' Le destinataire.
            Dim AdresseCourrier As IAdresse = Cotisation.Tiers.AdresseCourrier
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers
            ' The invoice's tiers is converted to Cheptel, and CType raises InvalidCastException
            ' if it is of another type. The last previous-year edition of the livre des bovins,
            ' when there is one, both extends the enclosure note and switches on the book
            ' complement.
            Dim EditLbAnneePrec As Elevage.Objets.Arsoe.HistoArsoeEdit = CType(Facture.Tiers, Elevage.Objets.Arsoe.Cheptel).EditionsArsoe.GetLastEditionLivreBovin(Cotisation.Annee - 1, True)
            Dim numDpt As Departement = Cotisation.NumeroTiers.ToDepartement()
            ' Assigned the value 3 further down, just before the complements are built.
            Dim Index As Integer

            With e.Document

                ' Information de mise sous pli.
                Dim InfoMiseSousPli As String = String.Empty
                ' The enclosure note joins its parts with " - ". For example, an invoice whose
                ' previous-year book ran to 12 pages, in 2011, gives "Env.Rep. - LB 2010 (pg:
                ' 12)". A debit-only cotisation with no book edition gets an empty note.
                If Facture.EstFacture Then InfoMiseSousPli = "Env.Rep."
                If EditLbAnneePrec IsNot Nothing Then
                    If Not String.IsNullOrEmpty(InfoMiseSousPli) Then InfoMiseSousPli &= " - "
                    InfoMiseSousPli &= "LB {0} (pg: {1})".ToFormatInvariant(Cotisation.Annee - 1, EditLbAnneePrec.NombrePages)
                End If
                Call .FormFieldSetValue("InfoMiseSousPli", InfoMiseSousPli)

                ' En-t�te.
                If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                    Call .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                Else
                    Call .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
                End If
                Call .FormFieldSetValue("Cheptel", NumTiers)
                Call .FormFieldSetValue("NomEleveur", AdresseCourrier.Destinataire1)
                Call .FormFieldSetValue("Adresse", AdresseCourrier.AdresseSeuleFormatted.ToPrintString)
                Call .FormFieldSetValue("CPVille", AdresseCourrier.CodePostalCommune)

                ' Le titre.
                Dim LibelleAppelCotis As String = String.Empty
                ' Same two title forms as in 2010, keyed on TypeFacture "F" or "P", with the year
                ' text changed. Any other code writes an empty title.
                If Cotisation.TypeFacture = "F" Then
                    LibelleAppelCotis = "L�appel de cotisation bovine 2011, � r�gler avant le {0}, incluant :".ToFormatInvariant(Facture.DateLimitePaiement.ToShortDateString())
                ElseIf Cotisation.TypeFacture = "P" Then
                    LibelleAppelCotis = "L'avis de pr�l�vement de votre cotisation bovine 2011, dont la somme sera pr�lev�e sur votre compte le {0} et compos� des �l�ments suivants :".ToFormatInvariant(Facture.DemandeFacturation.DateReglement.ToShortDateString)
                End If
                Call .FormFieldSetValue("LibelleAppelCotis", LibelleAppelCotis)

                ' Le tableau.
                Call .FormFieldSetValue("NbPapier", Cotisation.NombreMouvementPapier.ToNumberString)
                Call .FormFieldSetValue("NbElectronique", Cotisation.NombreMouvementElectronique.ToNumberString)
                ' The ignored-purchases line appears only when at least one movement was ignored.
                ' Otherwise the field is cleared so the template shows nothing there.
                If Cotisation.NombreMouvementIgnore > 0 Then
                    Call .FormFieldSetValue("InfoNbIgnore", "+ {0} achats d�animaux �trangers ignor�s dans le calcul du taux.".ToFormatInvariant(Cotisation.NombreMouvementIgnore))
                Else
                    Call .FormFieldSetValue("InfoNbIgnore", "")
                End If
                Call .FormFieldSetValue("TxPapier", Cotisation.LibelleTauxMouvementPapier)
                Call .FormFieldSetValue("TxElec", Cotisation.LibelleTauxMouvementElectronique)

                ' Paragraphe de remise.
                Dim ParagrapheRemise As String = String.Empty
                ' Three bands on the electronic rate. A rate of 0 depends on whether the tiers is
                ' signed up for electronic notification. A rate above 0 but below the threshold
                ' divided by 100 depends on AvecRemiseNotifElectronique. A rate at or above that
                ' value always gets the discount. With a threshold of 80, a rate of 0.5 falls in
                ' the middle band. A negative rate matches no band and leaves the paragraph empty.
                If Cotisation.TauxMouvementElectronique = 0 Then
                    If Cotisation.AdherantNotificationElectronique Then
                        ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous ne b�n�ficiez pas de la r�duction de cotisation de 0,20 � HT par bovin.".ToFormat(Cotisation.LibelleTauxMouvementElectronique)
                    Else
                        ParagrapheRemise = "N'�tant pas inscrit � un service de d�claration par voie �lectronique, vous ne b�n�ficiez pas de la remise de 0,20 � HT par bovin."
                    End If
                ElseIf 0 < Cotisation.TauxMouvementElectronique And CDbl(Cotisation.TauxMouvementElectronique) < (TypeCotis.TauxMinRemiseNotifElectronique / 100) Then
                    If Cotisation.AvecRemiseNotifElectronique Then
                        ' The discount is shown as NombreBovins times 0.2 in currency format with
                        ' two decimals, so 45 bovins gives 9.00.
                        ParagrapheRemise = "Malgr� seulement {0} de notifications saisies par internet, vous b�n�ficiez exceptionnellement de la r�duction de cotisation qui repr�sente {1:C2} HT cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique, Cotisation.NombreBovins * 0.2D)
                    Else
                        ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous ne b�n�ficiez pas de la r�duction de cotisation de 0,20 � HT par bovin cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique)
                    End If
                ElseIf CDbl(Cotisation.TauxMouvementElectronique) >= (TypeCotis.TauxMinRemiseNotifElectronique / 100) Then
                    ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous b�n�ficiez de la r�duction de cotisation qui repr�sente {1:C2} HT cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique, Cotisation.NombreBovins * 0.2D)
                End If
                Call .FormFieldSetValue("InfoRemise", ParagrapheRemise)

                ' Paragraphe service notifications �lectroniques (isol�).
                If Cotisation.NombreMouvementElectronique = 0 Then
                    ' Only Bas_Rhin and Haut_Rhin tiers get a contact sentence when they have no
                    ' electronic movements. For any other department the field is not set at all
                    ' in that case, while any electronic movement clears it.
                    If numDpt = Departement.Bas_Rhin Then
                        Call .FormFieldSetValue("InfoContactNotifElec", "Si ce service vous int�resse, vous pouvez nous contacter au 01.99.00.33.33 pour plus de renseignements.")
                    ElseIf numDpt = Departement.Haut_Rhin Then
                        Call .FormFieldSetValue("InfoContactNotifElec", "Si ce service vous int�resse, vous pouvez nous contacter au 01.99.00.44.44 pour plus de renseignements.")
                    End If
                Else
                    Call .FormFieldSetValue("InfoContactNotifElec", "")
                End If

                ' Tableau CVO.
                If CalculUbe Is Nothing Then
                    ' The message names the tiers number. Returning False makes
                    ' OnDocumentBeginWriteData set Handled to False, and the complement and phone
                    ' fields below are never written.
                    Call UserMessage.MessageCritical("Erreur chargement C.V.O", "Aucune donn�e C.V.O d�taill�e n'a pu �tre charg�e pour le cheptel {0}.", NumTiers)
                    Write2011 = False : Exit Function
                Else
                    Call .FormFieldSetValue("NbJVache", CalculUbe.NombreJoursVache.ToNumberString)
                    Call .FormFieldSetValue("NbJGenisse", CalculUbe.NombreJoursGenisse.ToNumberString)
                    Call .FormFieldSetValue("NbJMale", CalculUbe.NombreJoursMale.ToNumberString)
                    ' Days of presence are divided by 365.25 to give an average head count over
                    ' the year, shown with two decimals. For example, 7305 cow-days give 20.00.
                    ' The UBE total is simply the cow UBE plus the UBE for other bovins.
                    Call .FormFieldSetValue("MoyVache", (CalculUbe.NombreJoursVache / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("MoyGenisse", (CalculUbe.NombreJoursGenisse / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("MoyMale", (CalculUbe.NombreJoursMale / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("UbeVache", (CalculUbe.UbeVache).ToNumberString(2))
                    Call .FormFieldSetValue("UbeAutre", (CalculUbe.UbeAutresBovins).ToNumberString(2))
                    Call .FormFieldSetValue("UbeTotal", (CalculUbe.UbeVache + CalculUbe.UbeAutresBovins).ToNumberString(2))
                End If

                ' Les compl�ments.
                Index = 3

                ' The book block has three lines: a numbered title and two explanatory sentences.
                ' All three are empty when no previous-year edition was found.
                Dim InfoLBIT1 As String
                Dim InfoLBIT2 As String
                Dim InfoLBIT3 As String
                If EditLbAnneePrec Is Nothing Then
                    InfoLBIT1 = String.Empty : InfoLBIT2 = String.Empty : InfoLBIT3 = String.Empty
                Else
                    InfoLBIT1 = ("{0}." & vbTab & "Votre livre des bovins et votre r�capitulatif fiscal pour 2010.").ToFormatInvariant(Index)
                    InfoLBIT2 = "Le livre des bovins et le r�capitualitif fiscal vous sont envoy�s par d�faut pour l'ann�e 2010 (01/01 au 31/12)."
                    InfoLBIT3 = "A compter de cette ann�e, nous vous proposons de vous envoyer ces documents en fonction de vos besoins, en particulier comptables. Si vous �tes int�ress�, pensez � nous retourner le document pr�vu � cet effet !"
                    ' Once the book block is present, the debit block that follows is numbered 4
                    ' instead of 3.
                    Index += 1
                End If

                ' Paragraphe pr�l�vement automatique.
                Dim ProposerRemiseN98 As Boolean = True
                Dim InfoTitrePrel As String = String.Empty
                Dim InfoTextePrel As String = String.Empty
                Dim InfoTexteComp3 As String = String.Empty
                ' Same adhesion scan as in 2010, but here both debit texts put the contact
                ' deadline 7 days before DateLimitePaiement, so a limit of 31 March gives 24
                ' March.
                If Not Facture.EstPrelevement Then
                    Dim Prels As AdhesionPrelAutoCollection = Objets.AdhesionPrelAutoCollection.Load(Cotisation.Tiers)
                    If Prels IsNot Nothing AndAlso Prels.Count > 0 Then
                        For Each Prel As AdhesionPrelAuto In Prels
                            If Prel.EstActif And Prel.CodeOrganisme = Cotisation.CodeOrganisme Then
                                ProposerRemiseN98 = False : Exit For
                            End If
                        Next
                    End If
                    If ProposerRemiseN98 Then
                        ' Below 100 net TTC all three debit strings stay empty, so only the book
                        ' block, if any, is placed.
                        If Facture.Net.Ttc >= 100 Then
                            InfoTitrePrel = ("{0}." & vbTab & "Un nouveau mode de paiement : le pr�l�vement automatique.").ToFormatInvariant(Index)
                            InfoTextePrel = "Pour payer cette cotisation, nous vous proposons depuis 2010 de souscrire au pr�l�vement automatique et de b�n�ficier d'une remise de 3 % sur cette somme."
                            InfoTexteComp3 = "Si vous �tes int�ress�, vous pouvez nous contacter au 01.99.00.11.11 avant le {0}. Vous recevrez ensuite les documents n�cessaires � la mise en place de ce pr�l�vement automatique.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-7).ToShortDateString)
                        Else
                            InfoTitrePrel = String.Empty
                            InfoTextePrel = String.Empty
                            InfoTexteComp3 = String.Empty
                        End If
                    Else
                        InfoTitrePrel = ("{0}." & vbTab & "Payer cette cotisation par pr�l�vement automatique, c'est encore possible !").ToFormatInvariant(Index)
                        InfoTextePrel = "Vous avez souscrit au pr�l�vement automatique pour d'autres prestations de la Maison Exemple des Producteurs."
                        InfoTexteComp3 = "Si vous souhaitez inclure la cotisation I.P.P � votre autorisation de pr�l�vement et b�n�ficier de la remise de 3 %, vous pouvez nous contacter au 01.99.00.11.11 avant le {0}.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-7).ToShortDateString)
                    End If
                End If

                ' Same placement rule as in 2010, with three fields per block. When only one block
                ' exists it takes the Complement1 fields and the Complement2 fields are blanked.
                If Not String.IsNullOrEmpty(InfoLBIT1) And Not String.IsNullOrEmpty(InfoTitrePrel) Then
                    Call .FormFieldSetValue("Complement1Titre", InfoLBIT1)
                    Call .FormFieldSetValue("Complement1A", InfoLBIT2)
                    Call .FormFieldSetValue("Complement1B", InfoLBIT3)
                    Call .FormFieldSetValue("Complement2Titre", InfoTitrePrel)
                    Call .FormFieldSetValue("Complement2A", InfoTextePrel)
                    Call .FormFieldSetValue("Complement2B", InfoTexteComp3)
                ElseIf String.IsNullOrEmpty(InfoLBIT1) And Not String.IsNullOrEmpty(InfoTitrePrel) Then
                    Call .FormFieldSetValue("Complement1Titre", InfoTitrePrel)
                    Call .FormFieldSetValue("Complement1A", InfoTextePrel)
                    Call .FormFieldSetValue("Complement1B", InfoTexteComp3)
                    Call .FormFieldSetValue("Complement2Titre", String.Empty)
                    Call .FormFieldSetValue("Complement2A", String.Empty)
                    Call .FormFieldSetValue("Complement2B", String.Empty)
                ElseIf Not String.IsNullOrEmpty(InfoLBIT1) And String.IsNullOrEmpty(InfoTitrePrel) Then
                    Call .FormFieldSetValue("Complement1Titre", InfoLBIT1)
                    Call .FormFieldSetValue("Complement1A", InfoLBIT2)
                    Call .FormFieldSetValue("Complement1B", InfoLBIT3)
                    Call .FormFieldSetValue("Complement2Titre", String.Empty)
                    Call .FormFieldSetValue("Complement2A", String.Empty)
                    Call .FormFieldSetValue("Complement2B", String.Empty)
                ElseIf String.IsNullOrEmpty(InfoLBIT1) And String.IsNullOrEmpty(InfoTextePrel) Then
                    Call .FormFieldSetValue("Complement1Titre", String.Empty)
                    Call .FormFieldSetValue("Complement1A", String.Empty)
                    Call .FormFieldSetValue("Complement1B", String.Empty)
                    Call .FormFieldSetValue("Complement2Titre", String.Empty)
                    Call .FormFieldSetValue("Complement2A", String.Empty)
                    Call .FormFieldSetValue("Complement2B", String.Empty)
                End If

                ' Num�ros de t�l�phone.
                If numDpt = Departement.Haut_Rhin Then
                    ' A Haut_Rhin tiers sees its own department's number first. Every other
                    ' department, Bas_Rhin included, sees the Bas-Rhin number first.
                    Call .FormFieldSetValue("TelA", "Haut-Rhin : 01.99.00.22.22")
                    Call .FormFieldSetValue("TelB", "Bas-Rhin : 01.99.00.11.11")
                Else
                    Call .FormFieldSetValue("TelA", "Bas-Rhin : 01.99.00.11.11")
                    Call .FormFieldSetValue("TelB", "Haut-Rhin : 01.99.00.22.22")
                End If

            End With

            ' Reached only after the CVO table was filled, which is the one case where this
            ' routine reports success.
            Return True

        End Function

        ''' <summary>
        ''' Follows Write2011 with these changes: the enclosure prefix is "Env.Ret.", the department
        ''' phone number is reused inside the book text, and a third optional block about electronic
        ''' tags is added when AvecFactBouclesN10 or AvecFactBouclesR2Elec is set. All complement
        ''' lines are collected in a queue and then spread over nine fields instead of two fixed
        ''' blocks.
        ''' </summary>
        Private Shared Function Write2012(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument)) As Boolean

            ' Donn�es de la cotisation.
            Dim Cotisation As Cotisation = e.DataEntity
            Dim Facture As Facture = Cotisation.Facture
            Dim TypeCotis As TypeCotisation = Cotisation.TypeCotisation
            ' Cheptel.
            Dim CalculUbe As CalculUbe = CalculUbe.Load(New Elevage.Objets.Arsoe.IdentifiantCheptel(Cotisation.NumeroTiers), Cotisation.Annee - 1)
            ' Le destinataire.
            Dim AdresseCourrier As IAdresse = Cotisation.Tiers.AdresseCourrier
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers
            Dim EditLbAnneePrec As Elevage.Objets.Arsoe.HistoArsoeEdit = CType(Facture.Tiers, Elevage.Objets.Arsoe.Cheptel).EditionsArsoe.GetLastEditionLivreBovin(Cotisation.Annee - 1, True)
            Dim numDpt As Departement = Cotisation.NumeroTiers.ToDepartement()
            Dim Telephone As String
            Dim Index As Integer
            Dim InfBoite As String

            With e.Document

                ' Bas_Rhin tiers get one phone number, and every other department gets the other.
                ' The value is used only inside the book block's third line.
                Telephone = If(numDpt = Departement.Bas_Rhin, "01.99.00.11.11", "01.99.00.22.22")

                ' Information de mise sous pli.
                Dim InfoMiseSousPli As String = String.Empty
                ' Only this prefix differs from 2011. For example, a previous-year book of 8 pages
                ' gives "Env.Ret. - LB 2011 (pg: 8)".
                If Facture.EstFacture Then InfoMiseSousPli = "Env.Ret."
                If EditLbAnneePrec IsNot Nothing Then
                    If Not String.IsNullOrEmpty(InfoMiseSousPli) Then InfoMiseSousPli &= " - "
                    InfoMiseSousPli &= "LB {0} (pg: {1})".ToFormatInvariant(Cotisation.Annee - 1, EditLbAnneePrec.NombrePages)
                End If
                Call .FormFieldSetValue("InfoMiseSousPli", InfoMiseSousPli)

                ' En-t�te.
                If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                    Call .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                Else
                    Call .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
                End If
                Call .FormFieldSetValue("Cheptel", NumTiers)
                Call .FormFieldSetValue("NomEleveur", AdresseCourrier.Destinataire1)
                Call .FormFieldSetValue("Adresse", AdresseCourrier.AdresseSeuleFormatted.ToPrintString)
                Call .FormFieldSetValue("CPVille", AdresseCourrier.CodePostalCommune)

                ' Le titre.
                Dim LibelleAppelCotis As String = String.Empty
                ' Title forms as in 2011 with the year text advanced. Any TypeFacture other than
                ' "F" or "P" writes an empty title.
                If Cotisation.TypeFacture = "F" Then
                    LibelleAppelCotis = "L�appel de cotisation bovine 2012, � r�gler avant le {0}, incluant :".ToFormatInvariant(Facture.DateLimitePaiement.ToShortDateString())
                ElseIf Cotisation.TypeFacture = "P" Then
                    LibelleAppelCotis = "L'avis de pr�l�vement de votre cotisation bovine 2012, dont la somme sera pr�lev�e sur votre compte le {0} et compos� des �l�ments suivants :".ToFormatInvariant(Facture.DemandeFacturation.DateReglement.ToShortDateString)
                End If
                Call .FormFieldSetValue("LibelleAppelCotis", LibelleAppelCotis)

                ' Le tableau.
                Call .FormFieldSetValue("NbPapier", Cotisation.NombreMouvementPapier.ToNumberString)
                Call .FormFieldSetValue("NbElectronique", Cotisation.NombreMouvementElectronique.ToNumberString)
                If Cotisation.NombreMouvementIgnore > 0 Then
                    Call .FormFieldSetValue("InfoNbIgnore", "+ {0} achats d�animaux �trangers ignor�s dans le calcul du taux.".ToFormatInvariant(Cotisation.NombreMouvementIgnore))
                Else
                    Call .FormFieldSetValue("InfoNbIgnore", "")
                End If
                Call .FormFieldSetValue("TxPapier", Cotisation.LibelleTauxMouvementPapier)
                Call .FormFieldSetValue("TxElec", Cotisation.LibelleTauxMouvementElectronique)
                ' Paragraphe de remise.
                Dim ParagrapheRemise As String = String.Empty
                ' Same three-band discount rule as in 2011, compared against the cotisation type's
                ' threshold divided by 100.
                If Cotisation.TauxMouvementElectronique = 0 Then
                    If Cotisation.AdherantNotificationElectronique Then
                        ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous ne b�n�ficiez pas de la r�duction de cotisation de 0,20 � HT par bovin.".ToFormat(Cotisation.LibelleTauxMouvementElectronique)
                    Else
                        ParagrapheRemise = "N'�tant pas inscrit � un service de d�claration par voie �lectronique, vous ne b�n�ficiez pas de la remise de 0,20 � HT par bovin."
                    End If
                ElseIf 0 < Cotisation.TauxMouvementElectronique And CDbl(Cotisation.TauxMouvementElectronique) < (TypeCotis.TauxMinRemiseNotifElectronique / 100) Then
                    If Cotisation.AvecRemiseNotifElectronique Then
                        ParagrapheRemise = "Malgr� seulement {0} de notifications saisies par internet, vous b�n�ficiez exceptionnellement de la r�duction de cotisation qui repr�sente {1:C2} HT cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique, Cotisation.NombreBovins * 0.2D)
                    Else
                        ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous ne b�n�ficiez pas de la r�duction de cotisation de 0,20 � HT par bovin cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique)
                    End If
                ElseIf CDbl(Cotisation.TauxMouvementElectronique) >= (TypeCotis.TauxMinRemiseNotifElectronique / 100) Then
                    ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous b�n�ficiez de la r�duction de cotisation qui repr�sente {1:C2} HT cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique, Cotisation.NombreBovins * 0.2D)
                End If
                Call .FormFieldSetValue("InfoRemise", ParagrapheRemise)

                ' Paragraphe service notifications �lectroniques (isol�).
                If Cotisation.NombreMouvementElectronique = 0 Then
                    ' As in 2011, a tiers outside Bas_Rhin and Haut_Rhin with no electronic
                    ' movements leaves this field untouched.
                    If numDpt = Departement.Bas_Rhin Then
                        Call .FormFieldSetValue("InfoContactNotifElec", "Si ce service vous int�resse, vous pouvez nous contacter au 01.99.00.33.33 pour plus de renseignements.")
                    ElseIf numDpt = Departement.Haut_Rhin Then
                        Call .FormFieldSetValue("InfoContactNotifElec", "Si ce service vous int�resse, vous pouvez nous contacter au 01.99.00.44.44 pour plus de renseignements.")
                    End If
                Else
                    Call .FormFieldSetValue("InfoContactNotifElec", "")
                End If

                ' Tableau CVO.
                If CalculUbe Is Nothing Then
                    ' Returning False here skips both the queue of complements and the TelIPG
                    ' field.
                    Call UserMessage.MessageCritical("Erreur chargement C.V.O", "Aucune donn�e C.V.O d�taill�e n'a pu �tre charg�e pour le cheptel {0}.", NumTiers)
                    Write2012 = False : Exit Function
                Else
                    Call .FormFieldSetValue("NbJVache", CalculUbe.NombreJoursVache.ToNumberString)
                    Call .FormFieldSetValue("NbJGenisse", CalculUbe.NombreJoursGenisse.ToNumberString)
                    Call .FormFieldSetValue("NbJMale", CalculUbe.NombreJoursMale.ToNumberString)
                    Call .FormFieldSetValue("MoyVache", (CalculUbe.NombreJoursVache / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("MoyGenisse", (CalculUbe.NombreJoursGenisse / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("MoyMale", (CalculUbe.NombreJoursMale / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("UbeVache", (CalculUbe.UbeVache).ToNumberString(2))
                    Call .FormFieldSetValue("UbeAutre", (CalculUbe.UbeAutresBovins).ToNumberString(2))
                    Call .FormFieldSetValue("UbeTotal", (CalculUbe.UbeVache + CalculUbe.UbeAutresBovins).ToNumberString(2))
                End If

                ' Les qui sont en plus.
                Index = 3
                ' Each block enqueues a numbered title and then two sentences, so the queue always
                ' holds whole blocks in the order book, direct debit, tags. Index numbers only the
                ' titles.
                Dim ListeEnPlus As New Queue(Of String)

                ' Le LBIT.
                If EditLbAnneePrec IsNot Nothing Then
                    ' The first block present is numbered 3. Each earlier block that was added
                    ' raises the number by one for the next.
                    ListeEnPlus.Enqueue(("{0}." & vbTab & "Votre livre des bovins et votre r�capitulatif fiscal pour 2011.").ToFormatInvariant(Index))
                    ListeEnPlus.Enqueue("Le livre des bovins et le r�capitualitif fiscal vous sont envoy�s par d�faut pour l'ann�e 2011 (01/01 au 31/12).")
                    ListeEnPlus.Enqueue("Depuis 2011, nous vous proposons de vous envoyer ces documents � un autre moment de l'ann�e, en fonction de vos besoins, en particulier comptables. Si vous �tes int�ress�, merci de nous contacter au " & Telephone & ".")
                    Index += 1
                End If

                ' Paragraphe pr�l�vement automatique.
                Dim ProposerRemiseN98 As Boolean = True
                If Not Facture.EstPrelevement Then
                    Dim Prels As AdhesionPrelAutoCollection = Objets.AdhesionPrelAutoCollection.Load(Cotisation.Tiers)
                    If Prels IsNot Nothing AndAlso Prels.Count > 0 Then
                        For Each Prel As AdhesionPrelAuto In Prels
                            If Prel.EstActif And Prel.CodeOrganisme = Cotisation.CodeOrganisme Then
                                ProposerRemiseN98 = False : Exit For
                            End If
                        Next
                    End If
                    If ProposerRemiseN98 Then
                        ' Below 100 net TTC nothing is enqueued and Index stays as it was, so the
                        ' tags block takes the next number.
                        If Facture.Net.Ttc >= 100 Then
                            ListeEnPlus.Enqueue(("{0}." & vbTab & "Un nouveau mode de paiement : le pr�l�vement automatique.").ToFormatInvariant(Index))
                            ListeEnPlus.Enqueue("Pour payer cette cotisation, nous vous proposons depuis 2010 de souscrire au pr�l�vement automatique et de b�n�ficier d'une remise de 3 % sur cette somme.")
                            ListeEnPlus.Enqueue("Si vous �tes int�ress�, vous pouvez nous contacter au 01.99.00.11.11 avant le {0}. Vous recevrez ensuite les documents n�cessaires � la mise en place de ce pr�l�vement automatique.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-7).ToShortDateString))
                            Index += 1
                        End If
                    Else
                        ' This branch is reached when an active adhesion under the same organisme
                        ' code was found, and the reminder is enqueued whatever the invoice
                        ' amount.
                        ListeEnPlus.Enqueue(("{0}." & vbTab & "Payer cette cotisation par pr�l�vement automatique, c'est encore possible !").ToFormatInvariant(Index))
                        ListeEnPlus.Enqueue("Vous avez souscrit au pr�l�vement automatique pour d'autres prestations de la Maison Exemple des Producteurs.")
                        ListeEnPlus.Enqueue("Si vous souhaitez inclure la cotisation I.P.G � votre autorisation de pr�l�vement et b�n�ficier de la remise de 3 %, vous pouvez nous contacter au 01.99.00.11.11 avant le {0}.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-7).ToShortDateString))
                        Index += 1
                    End If
                End If

                ' Le livre des boucles.
                If Cotisation.AvecFactBouclesN10 Or Cotisation.AvecFactBouclesR2Elec Then
                    ' The tags block takes the current Index. Nothing is enqueued after it.
                    ListeEnPlus.Enqueue(("{0}." & vbTab & "La liste des boucles �lectroniques command�es en 2011.").ToFormatInvariant(Index))
                    ListeEnPlus.Enqueue("Comme pr�vu, l'appel de cotisation 2012 comporte cette ann�e la refacturation du surco�t des boucles �l�ctroniques que vous avez command� en 2011.")
                    ListeEnPlus.Enqueue("Vous trouverez ci-joint une liste d�taillant l'ensemble des boucles qui vous sont refactur�es au titre de 2011.")
                End If

                ' Remplissage des champs des compl�ments.
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                ' The nine fields are drained in queue order, and each gets the next line or an
                ' empty string once the queue runs dry. For example, with only the book and tags
                ' blocks, Complement1 gets the book, Complement2 gets the tags and Complement3 is
                ' blank. Three blocks of three lines fill the nine fields exactly.
                Call .FormFieldSetValue("Complement1Titre", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement1A", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement1B", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement2Titre", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement2A", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement2B", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement3Titre", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement3A", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement3B", InfBoite)


                ' Num�ros de t�l�phone.
                Call .FormFieldSetValue("TelIPG", "01.99.00.11.11")

            End With

            ' Success is only reported after the CVO table and every complement field were
            ' written.
            Return True

        End Function

        ''' <summary>
        ''' Same steps and order as Write2012, with every year in the texts moved on by one. The
        ''' book and tags blocks refer to the previous year, and the previous-year book edition and
        ''' CalculUbe are loaded for Annee minus 1.
        ''' </summary>
        Private Shared Function Write2013(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument)) As Boolean

            ' Donn�es de la cotisation.
            Dim Cotisation As Cotisation = e.DataEntity
            Dim Facture As Facture = Cotisation.Facture
            Dim TypeCotis As TypeCotisation = Cotisation.TypeCotisation
            ' Cheptel.
            Dim CalculUbe As CalculUbe = CalculUbe.Load(New Elevage.Objets.Arsoe.IdentifiantCheptel(Cotisation.NumeroTiers), Cotisation.Annee - 1)
            ' Le destinataire.
            Dim AdresseCourrier As IAdresse = Cotisation.Tiers.AdresseCourrier
            Dim NumTiers As String = Facture.Tiers.FormattedNumeroTiers
            Dim EditLbAnneePrec As Elevage.Objets.Arsoe.HistoArsoeEdit = CType(Facture.Tiers, Elevage.Objets.Arsoe.Cheptel).EditionsArsoe.GetLastEditionLivreBovin(Cotisation.Annee - 1, True)
            Dim numDpt As Departement = Cotisation.NumeroTiers.ToDepartement()
            Dim Telephone As String
            Dim Index As Integer
            Dim InfBoite As String

            With e.Document

                ' Bas_Rhin tiers get one number, and every other department gets the other. The
                ' value is used only inside the book block.
                Telephone = If(numDpt = Departement.Bas_Rhin, "01.99.00.11.11", "01.99.00.22.22")

                ' Information de mise sous pli.
                Dim InfoMiseSousPli As String = String.Empty
                If Facture.EstFacture Then InfoMiseSousPli = "Env.Ret."
                If EditLbAnneePrec IsNot Nothing Then
                    If Not String.IsNullOrEmpty(InfoMiseSousPli) Then InfoMiseSousPli &= " - "
                    ' The note joins the return-envelope marker and the previous-year book page
                    ' count with " - ". Either part may be missing, and the note is empty when
                    ' both are.
                    InfoMiseSousPli &= "LB {0} (pg: {1})".ToFormatInvariant(Cotisation.Annee - 1, EditLbAnneePrec.NombrePages)
                End If
                Call .FormFieldSetValue("InfoMiseSousPli", InfoMiseSousPli)

                ' En-t�te.
                If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                    Call .FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString())
                Else
                    Call .FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
                End If
                Call .FormFieldSetValue("Cheptel", NumTiers)
                Call .FormFieldSetValue("NomEleveur", AdresseCourrier.Destinataire1)
                Call .FormFieldSetValue("Adresse", AdresseCourrier.AdresseSeuleFormatted.ToPrintString)
                Call .FormFieldSetValue("CPVille", AdresseCourrier.CodePostalCommune)

                ' Le titre.
                Dim LibelleAppelCotis As String = String.Empty
                ' Title forms as in 2012 with the year text advanced. Any TypeFacture other than
                ' "F" or "P" writes an empty title.
                If Cotisation.TypeFacture = "F" Then
                    LibelleAppelCotis = "L�appel de cotisation bovine 2013, � r�gler avant le {0}, incluant :".ToFormatInvariant(Facture.DateLimitePaiement.ToShortDateString())
                ElseIf Cotisation.TypeFacture = "P" Then
                    LibelleAppelCotis = "L'avis de pr�l�vement de votre cotisation bovine 2013, dont la somme sera pr�lev�e sur votre compte le {0} et compos� des �l�ments suivants :".ToFormatInvariant(Facture.DemandeFacturation.DateReglement.ToShortDateString)
                End If
                Call .FormFieldSetValue("LibelleAppelCotis", LibelleAppelCotis)

                ' Le tableau.
                Call .FormFieldSetValue("NbPapier", Cotisation.NombreMouvementPapier.ToNumberString)
                Call .FormFieldSetValue("NbElectronique", Cotisation.NombreMouvementElectronique.ToNumberString)
                ' The ignored-purchases line is written only for a count above zero. Otherwise the
                ' field is cleared.
                If Cotisation.NombreMouvementIgnore > 0 Then
                    Call .FormFieldSetValue("InfoNbIgnore", "+ {0} achats d�animaux �trangers ignor�s dans le calcul du taux.".ToFormatInvariant(Cotisation.NombreMouvementIgnore))
                Else
                    Call .FormFieldSetValue("InfoNbIgnore", "")
                End If
                Call .FormFieldSetValue("TxPapier", Cotisation.LibelleTauxMouvementPapier)
                Call .FormFieldSetValue("TxElec", Cotisation.LibelleTauxMouvementElectronique)
                ' Paragraphe de remise.
                Dim ParagrapheRemise As String = String.Empty
                ' Same three bands as in 2011 and 2012. The discount amount is NombreBovins times
                ' 0.2, so 60 bovins show 12.00 in currency format.
                If Cotisation.TauxMouvementElectronique = 0 Then
                    If Cotisation.AdherantNotificationElectronique Then
                        ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous ne b�n�ficiez pas de la r�duction de cotisation de 0,20 � HT par bovin.".ToFormat(Cotisation.LibelleTauxMouvementElectronique)
                    Else
                        ParagrapheRemise = "N'�tant pas inscrit � un service de d�claration par voie �lectronique, vous ne b�n�ficiez pas de la remise de 0,20 � HT par bovin."
                    End If
                ElseIf 0 < Cotisation.TauxMouvementElectronique And CDbl(Cotisation.TauxMouvementElectronique) < (TypeCotis.TauxMinRemiseNotifElectronique / 100) Then
                    If Cotisation.AvecRemiseNotifElectronique Then
                        ParagrapheRemise = "Malgr� seulement {0} de notifications saisies par internet, vous b�n�ficiez exceptionnellement de la r�duction de cotisation qui repr�sente {1:C2} HT cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique, Cotisation.NombreBovins * 0.2D)
                    Else
                        ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous ne b�n�ficiez pas de la r�duction de cotisation de 0,20 � HT par bovin cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique)
                    End If
                ElseIf CDbl(Cotisation.TauxMouvementElectronique) >= (TypeCotis.TauxMinRemiseNotifElectronique / 100) Then
                    ParagrapheRemise = "Avec {0} de notifications saisies par internet, vous b�n�ficiez de la r�duction de cotisation qui repr�sente {1:C2} HT cette ann�e.".ToFormat(Cotisation.LibelleTauxMouvementElectronique, Cotisation.NombreBovins * 0.2D)
                End If
                Call .FormFieldSetValue("InfoRemise", ParagrapheRemise)

                ' Paragraphe service notifications �lectroniques (isol�).
                If Cotisation.NombreMouvementElectronique = 0 Then
                    ' Other departments with no electronic movements leave the field untouched, as
                    ' in the earlier years.
                    If numDpt = Departement.Bas_Rhin Then
                        Call .FormFieldSetValue("InfoContactNotifElec", "Si ce service vous int�resse, vous pouvez nous contacter au 01.99.00.33.33 pour plus de renseignements.")
                    ElseIf numDpt = Departement.Haut_Rhin Then
                        Call .FormFieldSetValue("InfoContactNotifElec", "Si ce service vous int�resse, vous pouvez nous contacter au 01.99.00.44.44 pour plus de renseignements.")
                    End If
                Else
                    Call .FormFieldSetValue("InfoContactNotifElec", "")
                End If

                ' Tableau CVO.
                If CalculUbe Is Nothing Then
                    ' Returning False makes the dispatcher report the event as unhandled. The
                    ' fields already set above remain in the document.
                    Call UserMessage.MessageCritical("Erreur chargement C.V.O", "Aucune donn�e C.V.O d�taill�e n'a pu �tre charg�e pour le cheptel {0}.", NumTiers)
                    Write2013 = False : Exit Function
                Else
                    Call .FormFieldSetValue("NbJVache", CalculUbe.NombreJoursVache.ToNumberString)
                    Call .FormFieldSetValue("NbJGenisse", CalculUbe.NombreJoursGenisse.ToNumberString)
                    Call .FormFieldSetValue("NbJMale", CalculUbe.NombreJoursMale.ToNumberString)
                    ' Dividing by 365.25 turns cumulative days into an average head count. For
                    ' example, 1826.25 heifer-days give 5.00.
                    Call .FormFieldSetValue("MoyVache", (CalculUbe.NombreJoursVache / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("MoyGenisse", (CalculUbe.NombreJoursGenisse / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("MoyMale", (CalculUbe.NombreJoursMale / 365.25).ToNumberString(2))
                    Call .FormFieldSetValue("UbeVache", (CalculUbe.UbeVache).ToNumberString(2))
                    Call .FormFieldSetValue("UbeAutre", (CalculUbe.UbeAutresBovins).ToNumberString(2))
                    Call .FormFieldSetValue("UbeTotal", (CalculUbe.UbeVache + CalculUbe.UbeAutresBovins).ToNumberString(2))
                End If

                ' Les qui sont en plus.
                Index = 3
                ' The queue keeps blocks in order, book then direct debit then tags, with three
                ' lines per block, so at most nine lines are ever enqueued.
                Dim ListeEnPlus As New Queue(Of String)

                ' Le LBIT.
                If EditLbAnneePrec IsNot Nothing Then
                    ' The book block is numbered 3 because it is always first when present.
                    ListeEnPlus.Enqueue(("{0}." & vbTab & "Votre livre des bovins et votre r�capitulatif fiscal pour 2012.").ToFormatInvariant(Index))
                    ListeEnPlus.Enqueue("Le livre des bovins et le r�capitualitif fiscal vous sont envoy�s par d�faut pour l'ann�e 2012 (01/01 au 31/12).")
                    ListeEnPlus.Enqueue("Depuis 2011, nous vous proposons de vous envoyer ces documents � un autre moment de l'ann�e, en fonction de vos besoins, en particulier comptables. Si vous �tes int�ress�, merci de nous contacter au " & Telephone & ".")
                    Index += 1
                End If

                ' Paragraphe pr�l�vement automatique.
                Dim ProposerRemiseN98 As Boolean = True
                If Not Facture.EstPrelevement Then
                    Dim Prels As AdhesionPrelAutoCollection = Objets.AdhesionPrelAutoCollection.Load(Cotisation.Tiers)
                    If Prels IsNot Nothing AndAlso Prels.Count > 0 Then
                        For Each Prel As AdhesionPrelAuto In Prels
                            ' Both conditions are evaluated. The first active adhesion under the
                            ' cotisation's organisme code switches the offer to a reminder and
                            ' ends the scan.
                            If Prel.EstActif And Prel.CodeOrganisme = Cotisation.CodeOrganisme Then
                                ProposerRemiseN98 = False : Exit For
                            End If
                        Next
                    End If
                    If ProposerRemiseN98 Then
                        ' Invoices under 100 net TTC, paid by a tiers without a matching active
                        ' adhesion, get no debit block and leave Index unchanged.
                        If Facture.Net.Ttc >= 100 Then
                            ListeEnPlus.Enqueue(("{0}." & vbTab & "Un nouveau mode de paiement : le pr�l�vement automatique.").ToFormatInvariant(Index))
                            ListeEnPlus.Enqueue("Pour payer cette cotisation, nous vous proposons depuis 2010 de souscrire au pr�l�vement automatique et de b�n�ficier d'une remise de 3 % sur cette somme.")
                            ListeEnPlus.Enqueue("Si vous �tes int�ress�, vous pouvez nous contacter au 01.99.00.11.11 avant le {0}. Vous recevrez ensuite les documents n�cessaires � la mise en place de ce pr�l�vement automatique.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-7).ToShortDateString))
                            Index += 1
                        End If
                    Else
                        ListeEnPlus.Enqueue(("{0}." & vbTab & "Payer cette cotisation par pr�l�vement automatique, c'est encore possible !").ToFormatInvariant(Index))
                        ListeEnPlus.Enqueue("Vous avez souscrit au pr�l�vement automatique pour d'autres prestations de la Maison Exemple des Producteurs.")
                        ListeEnPlus.Enqueue("Si vous souhaitez inclure la cotisation I.P.G � votre autorisation de pr�l�vement et b�n�ficier de la remise de 3 %, vous pouvez nous contacter au 01.99.00.11.11 avant le {0}.".ToFormatInvariant(Facture.DateLimitePaiement.AddDays(-7).ToShortDateString))
                        Index += 1
                    End If
                End If

                ' Le livre des boucles.
                If Cotisation.AvecFactBouclesN10 Or Cotisation.AvecFactBouclesR2Elec Then
                    ' The tags block is numbered after whichever of the book and debit blocks came
                    ' before it.
                    ListeEnPlus.Enqueue(("{0}." & vbTab & "La liste des boucles �lectroniques command�es en 2012.").ToFormatInvariant(Index))
                    ListeEnPlus.Enqueue("Comme pr�vu, l'appel de cotisation 2013 comporte cette ann�e la refacturation du surco�t des boucles �l�ctroniques que vous avez command� en 2012.")
                    ListeEnPlus.Enqueue("Vous trouverez ci-joint une liste d�taillant l'ensemble des boucles qui vous sont refactur�es au titre de 2012.")
                End If

                ' Remplissage des champs des compl�ments.
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                ' Each of the nine fields takes the next queued line or an empty string, so any
                ' fields not used by this letter come out blank.
                Call .FormFieldSetValue("Complement1Titre", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement1A", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement1B", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement2Titre", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement2A", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement2B", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement3Titre", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement3A", InfBoite)
                InfBoite = String.Empty : If ListeEnPlus.Count > 0 Then InfBoite = ListeEnPlus.Dequeue()
                Call .FormFieldSetValue("Complement3B", InfBoite)


                ' Num�ros de t�l�phone.
                Call .FormFieldSetValue("TelIPG", "01.99.00.11.11")

            End With

            ' Reached only when the CVO data loaded, so True means every field of this template
            ' was written.
            Return True

        End Function

        ''' <summary>
        ''' After the base handler runs, the reset is marked as handled without clearing or
        ''' rewriting any form field here.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

            MyBase.OnDocumentResetWrittenData(e)
            e.Handled = True

        End Sub

    End Class

End Namespace
