' Produces the Word letter that calls an ovine/caprine cotisation for one of the years 2009 to
' 2012, one document per Cotisation entity. The year and model number fixed at construction drive
' three overrides. Description names the edition, OnLoadingDocuments picks the template file under
' the Cotisation folder, and OnDocumentBeginWriteData sends each entity to a per-year writer that
' fills the template's form fields. For 2009 and 2010 the writers also filter entities, cancelling
' those meant for the other model, so the two models of a year accept complementary sets of
' entities. Years outside 2009–2012 get an error description, no template and no per-year writer.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets
Imports System.IO
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports GallaTor.Domain.Entities

Namespace Editions.Documents.Quarelia

   ''' <summary>
   ''' Both fields are ReadOnly and set only in the constructor, so an instance keeps one year and
   ''' one model for every entity it writes.
   ''' </summary>
   Friend NotInheritable Class Doc_Lettre_Cotis_OvineCaprine_Quarelia
      Inherits LordarenWordDocument(Of Cotisation)

      ' ============================================================================================================
      ' CONSTRUCTEUR
      ' ============================================================================================================
      Private ReadOnly _Annee As Annee
      ''' <summary>
      ''' May be Aucun; it selects the template variant and filter only for 2009 and 2010.
      ''' </summary>
      Private ReadOnly _NumModele As NumeroModeleDocument

#Region "Constructor"

      ''' <summary>
      ''' Passes Aucun as the model, which fits 2011 and 2012 only: with Aucun, 2009 and 2010 get no
      ''' template and their Description returns the error text.
      ''' </summary>
      Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee)
         Me.New(services, nombreExemplaires, annee, NumeroModeleDocument.Aucun)
      End Sub

      Public Sub New(services As IServiceProvider, nombreExemplaires As Integer, annee As Annee, numModele As NumeroModeleDocument)

         MyBase.New(services, nombreExemplaires)

         ' The check runs after the base constructor, so the base part is built before a Nothing
         ' year aborts the construction with the exception.
         ArgumentNullException.ThrowIfNull(annee, NameOf(annee))

         ' Sauvegarde des infos
         Me._Annee = annee
         Me._NumModele = numModele

      End Sub

#End Region

#Region "Description"

      ''' <summary>
      ''' The year is tested first, and the model only for 2009 and 2010; 2011 and 2012 ignore it. A
      ''' combination without a template, such as 2010 with Aucun or 2013 with any model, returns
      ''' the literal error text instead of throwing.
      ''' </summary>
      Public Overrides ReadOnly Property Description As String
         Get

            If Me._Annee = 2009 Then

               If Me._NumModele = NumeroModeleDocument.Document1 Then
                  ' The 67 and 68 prefixes match the numbers in the 2009 template file names
                  ' chosen in OnLoadingDocuments for Document1 and Document2.
                  Return StringExtensions.ToFormatInvariant("67 - Lettre - Appel Cotisation Ovine/Caprine - Année {0}", Me._Annee.Notation4Chiffres)
               ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then
                  Return StringExtensions.ToFormatInvariant("68 - Lettre - Appel Cotisation Ovine/Caprine - Année {0}", Me._Annee.Notation4Chiffres)
               Else
                  ' 2009 with a model other than Document1 or Document2 has no template either, so
                  ' the description and the template choice fail together.
                  Return "!! ERROR !!"
               End If

            ElseIf Me._Annee = 2010 Then

               If Me._NumModele = NumeroModeleDocument.Document1 Then
                  Return StringExtensions.ToFormatInvariant("Lettre - Appel Cotisation Ovine/Caprine - Année {0}", Me._Annee.Notation4Chiffres)
               ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then
                  ' The Document2 wording marks the direct-debit variant, which matches the "avec
                  ' prelevement" template picked for 2010 Document2.
                  Return StringExtensions.ToFormatInvariant("Lettre - Appel Cotisation Ovine/Caprine - Année {0} (avec possiblité de prél. auto.)", Me._Annee.Notation4Chiffres)
               Else
                  Return "!! ERROR !!"
               End If

            ElseIf Me._Annee = 2011 Or Me._Annee = 2012 Then

               ' Uses Or, not OrElse, so both comparisons are evaluated; the result is the same
               ' for these two years.
               Return StringExtensions.ToFormatInvariant("Lettre - Appel Cotisation Ovine/Caprine - Année {0}", Me._Annee.Notation4Chiffres)

            Else
               ' Any other year lands here, matching OnLoadingDocuments and
               ' OnDocumentBeginWriteData, which also have no branch for it.
               Return "!! ERROR !!"
            End If
         End Get
      End Property

#End Region

#Region "Chargement des Documents"

      ''' <summary>
      ''' Only sets e.ModeleFileName, after the base has handled the event; for an unknown year, or
      ''' 2009/2010 without Document1 or Document2, the property keeps whatever the base left in it.
      ''' </summary>
      Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
         MyBase.OnLoadingDocuments(e)

         ArgumentNullException.ThrowIfNull(e)

         ' Every template lives under ModeleDirectory\Cotisation\<year>\; e.g. 2011 resolves to
         ' Cotisation\2011\COTIS_DALROLOR_Courrier 2011 Ovins Caprins.doc.
         Dim _ModeleFolder As String = Path.Combine(Me.ModeleDirectory.FullName, "Cotisation")

         If Me._Annee = 2009 Then

            If Me._NumModele = NumeroModeleDocument.Document1 Then

               e.ModeleFileName = Path.Combine(_ModeleFolder, "2009", "COTIS_DALROLOR_67_Courrier 2009 Ovins Caprins.doc")

            ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then

               ' The 68 template is the one Write2009 fills only for entities outside the
               ' Bas-Rhin.
               e.ModeleFileName = Path.Combine(_ModeleFolder, "2009", "COTIS_DALROLOR_68_Courrier 2009 Ovins Caprins.doc")

            End If

         ElseIf Me._Annee = 2010 Then

            If Me._NumModele = NumeroModeleDocument.Document1 Then

               e.ModeleFileName = Path.Combine(_ModeleFolder, "2010", "COTIS_DALROLOR_Courrier 2010 Ovins Caprins.doc")

            ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then

               ' Paired with Write2010, which sends herds of more than 100 breeding animals to
               ' this Document2 template.
               e.ModeleFileName = Path.Combine(_ModeleFolder, "2010", "COTIS_DALROLOR_Courrier 2010 Ovins Caprins avec prelevement.doc")

            End If

         ElseIf Me._Annee = 2011 Then

            ' 2011 and 2012 have a single template each, so the model number plays no part from
            ' here on.
            e.ModeleFileName = Path.Combine(_ModeleFolder, "2011", "COTIS_DALROLOR_Courrier 2011 Ovins Caprins.doc")

         ElseIf Me._Annee = 2012 Then

            e.ModeleFileName = Path.Combine(_ModeleFolder, "2012", "COTIS_DALROLOR_Courrier 2012 Ovins Caprins.doc")

         End If

      End Sub

#End Region

#Region "Ecriture des données"

      ''' <summary>
      ''' Sends each entity to the writer for the constructed year. Handled is set after each writer
      ''' even when the writer set Cancel; for a year outside 2009–2012 neither flag is set here.
      ''' </summary>
      Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
         MyBase.OnDocumentBeginWriteData(e)

         ArgumentNullException.ThrowIfNull(e)

         ' A replay at the recorded date and time is refused outright: the event is cancelled and
         ' marked handled, so no letter is produced in that mode for any year.
         If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
            e.Cancel = True
            e.Handled = True
            Return
         End If

         If Me._Annee = 2009 Then

            Me.Write2009(e)
            e.Handled = True

         ElseIf Me._Annee = 2010 Then

            Me.Write2010(e)
            e.Handled = True

         ElseIf Me._Annee = 2011 Then

            ' Write2011 and Write2012 are Shared because they read no instance state: neither year
            ' filters by model.
            Write2011(e)
            e.Handled = True

         ElseIf Me._Annee = 2012 Then

            Write2012(e)
            e.Handled = True

         End If

      End Sub

      ''' <summary>
      ''' Writes only six fields: edition date, herd number, name, address, postcode and town, and
      ''' payment deadline. The 2009 letters carry no census, UBE or payment-mode text.
      ''' </summary>
      Private Sub Write2009(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

         ' Objet principal
         Dim _Cotis As Cotisation = e.DataEntity
         Dim _Facture As Facture = _Cotis.Facture
         ' The address comes from the cotisation's Tiers, while the herd number on the next line
         ' comes from the invoice's Tiers.
         Dim _Adresse As IAdresse = _Cotis.Tiers.AdresseCourrier
         Dim _NumCheptel As String = _Facture.Tiers.FormattedNumeroTiers

         ' Vérification du département et rédaction exclusive pour le Bas-Rhin avec le bon modèle
         If _Cotis.NumeroTiers.ToDepartement = Departement.Bas_Rhin Then
            ' Bas-Rhin entities are written only with Document1 and all others only with
            ' Document2; e.g. a Bas-Rhin entity under Document2 and a non-Bas-Rhin entity under
            ' Document1 both jump to Annuler and are cancelled.
            If Me._NumModele = NumeroModeleDocument.Document1 Then GoTo suite
            GoTo Annuler
         ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then
            GoTo suite
         Else
            GoTo Annuler
         End If

suite:   ' Récupération du document Word
         Dim _Doc As WordDocument = e.Document

         ' Ecriture des données dans le document Word

         ' Edition #
         If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
            _Doc.FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString)
         Else
            ' ToShortDateString formats with the current culture, so the printed date follows the
            ' machine's regional settings.
            _Doc.FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
         End If

         ' Coordonnées et Infos sur le courrier
         _Doc.FormFieldSetValue("Cheptel", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur", _Adresse.Destinataire1)
         _Doc.FormFieldSetValue("Adresse", _Adresse.AdresseSeuleFormatted.ToPrintString)
         _Doc.FormFieldSetValue("CPVille", _Adresse.CodePostalCommune)
         ' The deadline is taken from the invoice, not from the cotisation itself.
         _Doc.FormFieldSetValue("DtLimite", _Facture.DateLimitePaiement.ToShortDateString)

         ' Libération des objets
         _Doc = Nothing

         ' Exit Sub keeps the writing path from falling through into the Annuler label below.
         Exit Sub

Annuler:   ' Annulation de l'impression

         ' Only Cancel is set here; OnDocumentBeginWriteData still marks the event Handled after
         ' this returns.
         e.Cancel = True

      End Sub

      Private Sub Write2010(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

         ' Objet principal
         Dim _Cotis As Cotisation = e.DataEntity

         ' Sous objet facture
         Dim _Facture As Facture = _Cotis.Facture
         ' The same sources as in Write2009: the address from the cotisation's Tiers, the herd
         ' number from the invoice's Tiers.
         Dim _Adresse As IAdresse = _Cotis.Tiers.AdresseCourrier
         Dim _NumCheptel As String = _Facture.Tiers.FormattedNumeroTiers

         ' Vérification du minimum de reproducteur = 100 et rédaction exclusive avec le bon modèle
         If Me._NumModele = NumeroModeleDocument.Document1 Then
            ' Document1 takes herds with at most 100 breeding animals and Document2 those with
            ' more; e.g. 100 goes to Document1 and 101 to Document2. With any other model neither
            ' test cancels, and execution falls through to suite.
            If _Cotis.TotalReproducteurs <= 100 Then GoTo suite
            GoTo Annuler
         ElseIf Me._NumModele = NumeroModeleDocument.Document2 Then
            If _Cotis.TotalReproducteurs <= 100 Then GoTo Annuler
         End If

suite:   ' Récupération du document Word
         Dim _Doc As WordDocument = e.Document

         ' Ecriture des données dans le document Word

         ' Prélèvement Bloc Cap

         If _Cotis.TotalCaprinsReproducteurs >= 20 And Me._NumModele = NumeroModeleDocument.Document2 Then
            ' InfoEnvoi joins two marks: "Bc Cap." for 20 or more breeding goats and "Prel." for
            ' the Document2 direct-debit letter. E.g. 25 goats with Document2 give "Bc Cap. -
            ' Prel.", and 5 goats with Document1 give an empty field.
            _Doc.FormFieldSetValue("InfoEnvoi", "Bc Cap. - Prel.")
         ElseIf _Cotis.TotalCaprinsReproducteurs >= 20 And Not Me._NumModele = NumeroModeleDocument.Document2 Then
            _Doc.FormFieldSetValue("InfoEnvoi", "Bc Cap.")
         ElseIf _Cotis.TotalCaprinsReproducteurs < 20 And Me._NumModele = NumeroModeleDocument.Document2 Then
            _Doc.FormFieldSetValue("InfoEnvoi", "Prel.")
         Else
            _Doc.FormFieldSetValue("InfoEnvoi", String.Empty)
         End If

         ' Edition #
         If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
            _Doc.FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString)
         Else
            _Doc.FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
         End If

         ' Coordonnées et Infos sur le courrier
         _Doc.FormFieldSetValue("Cheptel", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur", _Adresse.Destinataire1)

         _Doc.FormFieldSetValue("Adresse", _Adresse.AdresseSeuleFormatted.ToPrintString)
         _Doc.FormFieldSetValue("CPVille", _Adresse.CodePostalCommune)

         ' Libellé Paiement

         Dim _TextLibAppel As String = String.Empty

         ' "F" quotes the invoice deadline and "P" the debit date of the billing request; any
         ' other TypeFacture leaves LibelleAppelCotis empty.
         If _Cotis.TypeFacture = "F" Then
            _TextLibAppel = StringExtensions.ToFormatInvariant("comme en 2009, l’appel de cotisation ovine/caprine pour l’année 2010 à régler avant le {0}", _Facture.DateLimitePaiement.ToShortDateString)
         ElseIf _Cotis.TypeFacture = "P" Then
            _TextLibAppel = StringExtensions.ToFormatInvariant("l'avis de prélèvement de votre cotisation ovine/caprine 2010, dont la somme sera prélevée sur votre compte le {0}", _Facture.DemandeFacturation.DateReglement.ToShortDateString)
         End If

         _Doc.FormFieldSetValue("LibelleAppelCotis", _TextLibAppel)
         ' NbDocCirc uses ToNumberString without a decimals argument, unlike the herd counts
         ' below.
         _Doc.FormFieldSetValue("NbDocCirc", _Cotis.NombreDocumentCirculationOC.ToNumberString)

         ' The fields with the 2 suffix are set separately with the same herd number, name and
         ' postcode, because each form field is filled by its own name.
         _Doc.FormFieldSetValue("Cheptel2", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur2", _Adresse.Destinataire1)
         _Doc.FormFieldSetValue("CPVille2", _Adresse.CodePostalCommune)

         ' Information sur le recensement

         Dim _InfoRec As String = If(_Cotis.AvecForfaitCvoOC, If(_Cotis.AnneeRecensementOC Is Nothing, "A ce jour, aucun recensement ne nous a été transmis pour votre cheptel. " &
                                                                                                 "Votre C.V.O Equarissage est par conséquent basée sur un forfait de 3,00 € HT.",
                                                           StringExtensions.ToFormat("A ce jour, le dernier recensement que vous nous avez transmis correspond à l'année {0}. " &
                                                                                     "Cependant, ce recensement ne comportant ni reproducteurs, ni animaux engraissés, vous êtes redevable d'un forfait de 3,00 € HT.",
                                                                                     _Cotis.AnneeRecensementOC.Notation4Chiffres)),
                                                   StringExtensions.ToFormat("A ce jour, le dernier recensement que vous nous avez transmis correspond à l'année {0}. Le calcul du nombre d'UBE " &
                                                                             "à partir de ce recensement est détaillé ci-dessous.", _Cotis.AnneeRecensementOC.Notation4Chiffres))

         ' The text was chosen above from three cases: with a forfait and no census year, with a
         ' forfait and a census year, or without a forfait. The third case reads
         ' AnneeRecensementOC without a Nothing test, so it relies on a census year being present
         ' whenever no forfait applies.
         _Doc.FormFieldSetValue("InfoDernierRec", _InfoRec)

         ' Détail Nombre UBE
         _Doc.FormFieldSetValue("REOVLA", _Cotis.OvinsLaitReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("REOVVI", _Cotis.OvinsViandeReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("ENGOVI", _Cotis.OvinsEngraissesAnneePassee.ToNumberString(0))

         ' Totals and UBE values are read as the Cotisation computes them, and nothing is summed
         ' here. Head counts print with 0 decimals, UBE values with 2.
         _Doc.FormFieldSetValue("REOV", _Cotis.TotalOvinsReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("UbeRepOv", _Cotis.UbeOvinsReproducteurs.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeEngOv", _Cotis.UbeOvinsEngraissement.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeOvi", _Cotis.UbeTotalOvins.ToNumberString(2))

         _Doc.FormFieldSetValue("RECALA", _Cotis.CaprinsLaitReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("RECAVI", _Cotis.CaprinsViandeReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("ENGCAP", _Cotis.CaprinsEngraissesAnneePassee.ToNumberString(0))

         _Doc.FormFieldSetValue("RECA", _Cotis.TotalCaprinsReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("UbeRepCa", _Cotis.UbeCaprinsReproducteurs.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeEngCa", _Cotis.UbeCaprinsEngraissement.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeCap", _Cotis.UbeTotalCaprins.ToNumberString(2))

         ' Libération des objets
         _Doc = Nothing

         ' Exit Sub keeps a written letter from falling through into Annuler.
         Exit Sub

Annuler:   ' Annulation de l'impression

         ' Sets only Cancel, like Write2009; the caller still sets Handled.
         e.Cancel = True

      End Sub

      ''' <summary>
      ''' Writes the same fields as Write2010 except InfoEnvoi. There is no model or herd-size
      ''' filter, so every entity of a 2011 run gets a letter.
      ''' </summary>
      Private Shared Sub Write2011(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

         ' Objet principal
         Dim _Cotis As Cotisation = e.DataEntity

         ' Sous objet facture
         Dim _Facture As Facture = _Cotis.Facture
         Dim _Adresse As IAdresse = _Cotis.Tiers.AdresseCourrier
         Dim _NumCheptel As String = _Facture.Tiers.FormattedNumeroTiers

         ' Récupération du document Word
         Dim _Doc As WordDocument = e.Document

         ' Ecriture des données dans le document Word

         ' Edition #
         If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
            _Doc.FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString)
         Else
            _Doc.FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
         End If

         ' Coordonnées et Infos sur le courrier
         _Doc.FormFieldSetValue("Cheptel", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur", _Adresse.Destinataire1)

         _Doc.FormFieldSetValue("Adresse", _Adresse.AdresseSeuleFormatted.ToPrintString)
         _Doc.FormFieldSetValue("CPVille", _Adresse.CodePostalCommune)

         ' Libellé Paiement

         Dim _TextLibAppel As String = String.Empty

         If _Cotis.TypeFacture = "F" Then
            ' Only the years quoted in this text and the next differ from Write2010 and Write2012.
            _TextLibAppel = StringExtensions.ToFormatInvariant("comme en 2010, l’appel de cotisation ovine/caprine pour l’année 2011 à régler avant le {0}", _Facture.DateLimitePaiement.ToShortDateString)
         ElseIf _Cotis.TypeFacture = "P" Then
            _TextLibAppel = StringExtensions.ToFormatInvariant("l'avis de prélèvement de votre cotisation ovine/caprine 2011, dont la somme sera prélevée sur votre compte le {0}", _Facture.DemandeFacturation.DateReglement.ToShortDateString)
         End If

         _Doc.FormFieldSetValue("LibelleAppelCotis", _TextLibAppel)
         ' The census and UBE blocks below repeat Write2010 field for field, so a template field
         ' rename has to be made in each writer.
         _Doc.FormFieldSetValue("NbDocCirc", _Cotis.NombreDocumentCirculationOC.ToNumberString)

         _Doc.FormFieldSetValue("Cheptel2", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur2", _Adresse.Destinataire1)
         _Doc.FormFieldSetValue("CPVille2", _Adresse.CodePostalCommune)

         ' Information sur le recensement

         Dim _InfoRec As String = If(_Cotis.AvecForfaitCvoOC, If(_Cotis.AnneeRecensementOC Is Nothing, "A ce jour, aucun recensement ne nous a été transmis pour votre cheptel. " &
                                                                                                 "Votre C.V.O Equarissage est par conséquent basée sur un forfait de 3,00 € HT.",
                                                           StringExtensions.ToFormat("A ce jour, le dernier recensement que vous nous avez transmis correspond à l'année {0}. " &
                                                                                     "Cependant, ce recensement ne comportant ni reproducteurs, ni animaux engraissés, vous êtes redevable d'un forfait de 3,00 € HT.",
                                                                                     _Cotis.AnneeRecensementOC.Notation4Chiffres)),
                                                   StringExtensions.ToFormat("A ce jour, le dernier recensement que vous nous avez transmis correspond à l'année {0}. Le calcul du nombre d'UBE " &
                                                                             "à partir de ce recensement est détaillé ci-dessous.", _Cotis.AnneeRecensementOC.Notation4Chiffres))

         _Doc.FormFieldSetValue("InfoDernierRec", _InfoRec)

         ' Détail Nombre UBE
         _Doc.FormFieldSetValue("REOVLA", _Cotis.OvinsLaitReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("REOVVI", _Cotis.OvinsViandeReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("ENGOVI", _Cotis.OvinsEngraissesAnneePassee.ToNumberString(0))

         _Doc.FormFieldSetValue("REOV", _Cotis.TotalOvinsReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("UbeRepOv", _Cotis.UbeOvinsReproducteurs.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeEngOv", _Cotis.UbeOvinsEngraissement.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeOvi", _Cotis.UbeTotalOvins.ToNumberString(2))

         _Doc.FormFieldSetValue("RECALA", _Cotis.CaprinsLaitReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("RECAVI", _Cotis.CaprinsViandeReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("ENGCAP", _Cotis.CaprinsEngraissesAnneePassee.ToNumberString(0))

         _Doc.FormFieldSetValue("RECA", _Cotis.TotalCaprinsReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("UbeRepCa", _Cotis.UbeCaprinsReproducteurs.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeEngCa", _Cotis.UbeCaprinsEngraissement.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeCap", _Cotis.UbeTotalCaprins.ToNumberString(2))

         ' Libération des objets
         _Doc = Nothing

      End Sub

      ''' <summary>
      ''' The same as Write2011 apart from the years quoted in the payment text. A change to the
      ''' field set must be copied into each writer separately.
      ''' </summary>
      Private Shared Sub Write2012(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))

         ' Objet principal
         Dim _Cotis As Cotisation = e.DataEntity

         ' Sous objet facture
         Dim _Facture As Facture = _Cotis.Facture
         Dim _Adresse As IAdresse = _Cotis.Tiers.AdresseCourrier
         Dim _NumCheptel As String = _Facture.Tiers.FormattedNumeroTiers

         ' Récupération du document Word
         Dim _Doc As WordDocument = e.Document

         ' Ecriture des données dans le document Word

         ' Edition #
         If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
            _Doc.FormFieldSetValue("DtEdition", e.EditHistoView.DateHeureEdition.ToShortDateString)
         Else
            _Doc.FormFieldSetValue("DtEdition", Date.Now.ToShortDateString)
         End If

         ' Coordonnées et Infos sur le courrier
         _Doc.FormFieldSetValue("Cheptel", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur", _Adresse.Destinataire1)

         _Doc.FormFieldSetValue("Adresse", _Adresse.AdresseSeuleFormatted.ToPrintString)
         _Doc.FormFieldSetValue("CPVille", _Adresse.CodePostalCommune)

         ' Libellé Paiement

         Dim _TextLibAppel As String = String.Empty

         If _Cotis.TypeFacture = "F" Then
            ' As in the other years, a TypeFacture other than "F" or "P" leaves the payment text
            ' empty.
            _TextLibAppel = StringExtensions.ToFormatInvariant("comme en 2011, l’appel de cotisation ovine/caprine pour l’année 2012 à régler avant le {0}", _Facture.DateLimitePaiement.ToShortDateString)
         ElseIf _Cotis.TypeFacture = "P" Then
            _TextLibAppel = StringExtensions.ToFormatInvariant("l'avis de prélèvement de votre cotisation ovine/caprine 2012, dont la somme sera prélevée sur votre compte le {0}", _Facture.DemandeFacturation.DateReglement.ToShortDateString)
         End If

         _Doc.FormFieldSetValue("LibelleAppelCotis", _TextLibAppel)
         _Doc.FormFieldSetValue("NbDocCirc", _Cotis.NombreDocumentCirculationOC.ToNumberString)

         _Doc.FormFieldSetValue("Cheptel2", _NumCheptel)
         _Doc.FormFieldSetValue("NomEleveur2", _Adresse.Destinataire1)
         _Doc.FormFieldSetValue("CPVille2", _Adresse.CodePostalCommune)

         ' Information sur le recensement

         Dim _InfoRec As String = If(_Cotis.AvecForfaitCvoOC, If(_Cotis.AnneeRecensementOC Is Nothing, "A ce jour, aucun recensement ne nous a été transmis pour votre cheptel. " &
                                                                                                 "Votre C.V.O Equarissage est par conséquent basée sur un forfait de 3,00 € HT.",
                                                           StringExtensions.ToFormat("A ce jour, le dernier recensement que vous nous avez transmis correspond à l'année {0}. " &
                                                                                     "Cependant, ce recensement ne comportant ni reproducteurs, ni animaux engraissés, vous êtes redevable d'un forfait de 3,00 € HT.",
                                                                                     _Cotis.AnneeRecensementOC.Notation4Chiffres)),
                                                   StringExtensions.ToFormat("A ce jour, le dernier recensement que vous nous avez transmis correspond à l'année {0}. Le calcul du nombre d'UBE " &
                                                                             "à partir de ce recensement est détaillé ci-dessous.", _Cotis.AnneeRecensementOC.Notation4Chiffres))

         _Doc.FormFieldSetValue("InfoDernierRec", _InfoRec)

         ' Détail Nombre UBE
         _Doc.FormFieldSetValue("REOVLA", _Cotis.OvinsLaitReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("REOVVI", _Cotis.OvinsViandeReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("ENGOVI", _Cotis.OvinsEngraissesAnneePassee.ToNumberString(0))

         _Doc.FormFieldSetValue("REOV", _Cotis.TotalOvinsReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("UbeRepOv", _Cotis.UbeOvinsReproducteurs.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeEngOv", _Cotis.UbeOvinsEngraissement.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeOvi", _Cotis.UbeTotalOvins.ToNumberString(2))

         _Doc.FormFieldSetValue("RECALA", _Cotis.CaprinsLaitReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("RECAVI", _Cotis.CaprinsViandeReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("ENGCAP", _Cotis.CaprinsEngraissesAnneePassee.ToNumberString(0))

         _Doc.FormFieldSetValue("RECA", _Cotis.TotalCaprinsReproducteurs.ToNumberString(0))
         _Doc.FormFieldSetValue("UbeRepCa", _Cotis.UbeCaprinsReproducteurs.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeEngCa", _Cotis.UbeCaprinsEngraissement.ToNumberString(2))
         _Doc.FormFieldSetValue("UbeCap", _Cotis.UbeTotalCaprins.ToNumberString(2))

         ' Libération des objets
         _Doc = Nothing

      End Sub

#End Region

#Region "Reset"

      ''' <summary>
      ''' Lets the base reset run first, then marks the event Handled; nothing the Write methods
      ''' filled is cleared by this class itself.
      ''' </summary>
      Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
         MyBase.OnDocumentResetWrittenData(e)
         e.Handled = True
      End Sub

#End Region

   End Class

End Namespace
