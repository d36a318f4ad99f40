' Fills the Word recap of a bovine contribution call (Cotisation) for one year. The template and
' the field content are chosen by year and, for 2009, by a model number given at construction.
' OnLoadingDocuments supplies the template path. OnDocumentBeginWriteData receives one Cotisation
' in e.DataEntity and dispatches on _Annee to Write2009 or Write2010. Write2009 first cancels each
' record whose department and flags do not belong to the current model, so running the five 2009
' models splits the records between them; Write2010 writes records into its single template. Both
' fill form fields from the Cotisation and from a CalculUbe loaded for the previous year.
Imports Lordaren.Elevage.Objets
Imports Lordaren.Elevage.Objets.Statistiques
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports Lordaren.Core
Imports Lordaren.Core.Editions

Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports GallaTor.Office.Interop
Imports GallaTor.UI.Core
Imports GallaTor.Extensions.StringExtensions
Imports GallaTor.Extensions.Int32Extensions
Imports GallaTor.Extensions.DoubleExtensions
Imports GallaTor.Extensions.DecimalExtensions

Namespace Editions.Documents.Quarelia

    ''' <summary>
    ''' Sealed class whose _Annee and _NumModele are set once in the constructor and read by
    ''' Description, OnLoadingDocuments and Write2009, so one instance serves a single year and
    ''' model.
    ''' </summary>
    Friend NotInheritable Class Doc_Recap_Cotis_Bovine_Quarelia
        Inherits LordarenWordDocument(Of Cotisation)

#Region "Constructeurs"
        ''' <summary>
        ''' Uses NumeroModeleDocument.Aucun, which suits 2010 because nothing on that path reads the
        ''' model. For 2009 it matches no branch, so Description gives "!! ERROR !!", no template
        ''' path is set and Write2009 cancels every record.
        ''' </summary>
        Public Sub New(services As IServiceProvider,
                       nombreExemplaires As Integer,
                       annee As References.Annee)
            Me.New(services, nombreExemplaires, annee, NumeroModeleDocument.Aucun)
        End Sub

        Public Sub New(services As IServiceProvider,
                       nombreExemplaires As Integer,
                       annee As References.Annee,
                       numModele As NumeroModeleDocument)
            MyBase.New(services, nombreExemplaires)
            ' annee must not be Nothing. The check comes after MyBase.New because Visual Basic
            ' requires the base constructor call to be the first statement.
            ArgumentNullException.ThrowIfNull(annee, "annee")

            _Annee = annee
            _NumModele = numModele
        End Sub
#End Region

#Region "Propriétés"
        Public Overrides ReadOnly Property Description() As String
            Get
                ' Only 2009 and 2010 have a label. Any other year, or a 2009 model outside
                ' Document1 to Document5, gives "!! ERROR !!". The leading 67 or 68 matches the
                ' department that Write2009 routes to each 2009 model.
                Select Case _Annee
                    Case 2009
                        If _NumModele = NumeroModeleDocument.Document1 Then
                            Return "67 - Récapitulatif - Appel Cotisation Bovine - Année {0} (Avec remise N98)".ToFormatInvariant(_Annee.Notation4Chiffres)
                        ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                            Return "67 - Récapitulatif - Appel Cotisation Bovine - Année {0} (Sans remise N98)".ToFormatInvariant(_Annee.Notation4Chiffres)
                        ElseIf _NumModele = NumeroModeleDocument.Document3 Then
                            Return "68 - Récapitulatif - Appel Cotisation Bovine - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                        ElseIf _NumModele = NumeroModeleDocument.Document4 Then
                            Return "68 - Récapitulatif - Appel Cotisation Bovine - Année {0} (C.V.O Seule)".ToFormatInvariant(_Annee.Notation4Chiffres)
                        ElseIf _NumModele = NumeroModeleDocument.Document5 Then
                            Return "67 - Récapitulatif - Appel Cotisation Bovine - Année {0} (C.V.O Seule)".ToFormatInvariant(_Annee.Notation4Chiffres)
                        Else
                            Return "!! ERROR !!"
                        End If
                    Case 2010
                        Return "Récapitulatif - Appel Cotisation Bovine - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    Case Else
                        Return "!! ERROR !!"
                End Select
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Both fields stay fixed for the lifetime of the instance, so every record written by it
        ''' uses the same year branch and, for 2009, the same model filter.
        ''' </summary>
        Private ReadOnly _Annee As References.Annee
        Private ReadOnly _NumModele As NumeroModeleDocument

#Region "Événements"
        Protected Overrides Sub OnLoadingDocuments(e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)
            ArgumentNullException.ThrowIfNull(e, "e")

            ' Templates live in a Cotisation folder under ModeleDirectory, then in a year
            ' subfolder. The chain below sets ModeleFileName only for 2009 models Document1 to
            ' Document5 and for 2010; in every other case e.ModeleFileName is left as it came.
            Dim _CheminModele As String = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation")
            If _Annee = 2009 Then
                If _NumModele = NumeroModeleDocument.Document1 Then
                    e.ModeleFileName = IO.Path.Combine(_CheminModele, "2009", "COTIS_DALROLOR_67_Récap Cotis 2009.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                    e.ModeleFileName = IO.Path.Combine(_CheminModele, "2009", "COTIS_DALROLOR_67_Récap Cotis 2009 sans remise N98.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document3 Then
                    e.ModeleFileName = IO.Path.Combine(_CheminModele, "2009", "COTIS_DALROLOR_68_Récap Cotis 2009.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document4 Then
                    e.ModeleFileName = IO.Path.Combine(_CheminModele, "2009", "COTIS_DALROLOR_68_Récap Cotis 2009 - CVO Seule.doc")
                ElseIf _NumModele = NumeroModeleDocument.Document5 Then
                    e.ModeleFileName = IO.Path.Combine(_CheminModele, "2009", "COTIS_DALROLOR_67_Récap Cotis 2009 - CVO Seule.doc")
                End If

            ElseIf _Annee = 2010 Then
                e.ModeleFileName = IO.Path.Combine(_CheminModele, "2010", "COTIS_DALROLOR_Récap Cotis 2010.doc")

            End If
        End Sub

        Protected Overrides Sub OnDocumentBeginWriteData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentBeginWriteData(e)
            ArgumentNullException.ThrowIfNull(e, "e")

            ' In a replay at the recorded date and time, nothing is written. The entry is cancelled and marked
            ' handled before any year-specific code runs.
            If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                e.Cancel = True
                e.Handled = True

                Return
            End If

            ' e.Handled takes the writer's result. That is True after writing or after cancelling
            ' a record, and False only when the CalculUbe data could not be loaded; a year other
            ' than 2009 or 2010 leaves Handled untouched.
            If _Annee = 2009 Then
                e.Handled = Write2009(e)

            ElseIf _Annee = 2010 Then
                e.Handled = Write2010(e)

            End If
        End Sub

        Private Function Write2009(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument)) As Boolean
            Dim _Cotis As Facturation.Objets.Cotisation = e.DataEntity
            Dim _Facture As Facture = _Cotis.Facture
            Dim _TypeCotis As TypeCotisation = _Cotis.TypeCotisation
            ' The CVO data comes from the year before the contribution's Annee for the same
            ' NumeroTiers; for example, a 2009 contribution loads the 2008 figures. Load may
            ' return Nothing, and that is only checked after the other fields have been written.
            Dim _CalculUBE As CalculUbe = CalculUbe.Load(New IdentifiantCheptel(_Cotis.NumeroTiers), _Cotis.Annee - 1)
            Dim _NumCheptel As String = _Facture.Tiers.FormattedNumeroTiers
            Dim _InfoRemise As String = String.Empty

            Dim _Departement As References.Departement = _Cotis.NumeroTiers.ToDepartement()

            ' Each record fits exactly one 2009 model, and under any other model it is cancelled
            ' with Return True, so it is skipped rather than reported as failed. For Bas_Rhin, a
            ' forfait goes to Document5, else an N98 refund goes to Document1, else it goes to
            ' Document2. Every other department goes to Document4 for a forfait, else to Document3
            ' with AvecNombreBovins, else to Document4. AvecForfaitBovins is tested first, so a
            ' record that also has AvecRemboursementN98 goes to Document5.
            Select Case _Departement
                Case References.Departement.Bas_Rhin ' 67
                    If _Cotis.AvecForfaitBovins Then
                        If Not _NumModele = NumeroModeleDocument.Document5 Then
                            e.Cancel = True

                            Return True
                        End If
                    ElseIf _Cotis.AvecRemboursementN98 Then
                        If Not _NumModele = NumeroModeleDocument.Document1 Then
                            e.Cancel = True

                            Return True
                        End If
                    Else
                        If Not _NumModele = NumeroModeleDocument.Document2 Then
                            e.Cancel = True

                            Return True
                        End If
                    End If

                Case Else ' 68
                    If _Cotis.AvecForfaitBovins Then
                        If Not _NumModele = NumeroModeleDocument.Document4 Then
                            e.Cancel = True

                            Return True
                        End If
                    ElseIf _Cotis.AvecNombreBovins Then
                        If Not _NumModele = NumeroModeleDocument.Document3 Then
                            e.Cancel = True

                            Return True
                        End If
                    Else
                        If Not _NumModele = NumeroModeleDocument.Document4 Then
                            e.Cancel = True

                            Return True
                        End If
                    End If

            End Select

            ' From here on the record belongs to the current model, so the fields are written for
            ' it.
            With e.Document
                .FormFieldSetValue("Cheptel", _NumCheptel)

                ' Only the two Bas_Rhin models without forfait carry the bovine-book paragraph.
                ' Its wording depends on whether the holder receives notifications electronically.
                If _NumModele = NumeroModeleDocument.Document1 Or _NumModele = NumeroModeleDocument.Document2 Then
                    If Not _Cotis.AdherantNotificationElectronique Then
                        _InfoRemise = "En raison d’un retard lié à la mise en place de cet appel de cotisation, nous avons préféré éditer le livre des bovins dès le {0} et vous le faire parvenir avec l’appel de cotisation du G.D.S."
                        .FormFieldSetValue("InfoLivreHorsInt", _InfoRemise.ToFormatInvariant(_Cotis.DateEditionLivreBovin.ToShortDateString()))
                        .FormFieldSetValue("InfoLivreHorsInt2", "Le nombre de bovins pris en compte est donc le même que sur le livre des bovins, soit :")
                    Else
                        .FormFieldSetValue("InfoLivreHorsInt", "En tant qu'abonné à la notification par internet, vous n'avez pas reçu le livre des bovins 2008, néanmoins, vous pouvez le demander sur le coupon à retourner avec l'appel de cotisation.")
                        .FormFieldSetValue("InfoLivreHorsInt2", "Le chiffre pris en compte est de :")
                    End If
                End If

                ' Document4 and Document5 are the CVO-only models, per their Description labels.
                ' They get neither the bovine count nor the movement and discount block below.
                If Not _NumModele = NumeroModeleDocument.Document4 And
                   Not _NumModele = NumeroModeleDocument.Document5 Then
                    .FormFieldSetValue("NbBovins", _Cotis.NombreBovins.ToNumberString(0))
                End If

                If Not _NumModele = NumeroModeleDocument.Document4 And
                   Not _NumModele = NumeroModeleDocument.Document5 Then
                    ' The counts and the rate labels are copied as they stand. The discount test
                    ' below uses the numeric TauxMouvementElectronique, not the label.
                    .FormFieldSetValue("NbPapier", _Cotis.NombreMouvementPapier.ToNumberString())
                    .FormFieldSetValue("NbElectronique", _Cotis.NombreMouvementElectronique.ToNumberString())

                    ' Ignored purchases are mentioned only when there is at least one; otherwise
                    ' the field is set to empty text.
                    If _Cotis.NombreMouvementIgnore > 0 Then
                        .FormFieldSetValue("InfoNbIgnore", "+ {0} achats d’animaux étrangers ignorés dans le calcul du taux.".ToFormatInvariant(_Cotis.NombreMouvementIgnore))
                    Else
                        .FormFieldSetValue("InfoNbIgnore", "")
                    End If

                    .FormFieldSetValue("TxPapier", _Cotis.LibelleTauxMouvementPapier)
                    .FormFieldSetValue("TxElec", _Cotis.LibelleTauxMouvementElectronique)

                    ' TauxMouvementElectronique is compared as a fraction with
                    ' TauxMinRemiseNotifElectronique divided by 100. With a minimum of 50 the
                    ' threshold is 0.5: a rate of 0 takes the first branch, 0.3 the second, where
                    ' AvecRemiseNotifElectronique decides whether the discount was granted anyway,
                    ' and 0.5 or more the third. The amount quoted is 0.2 per bovine, so 150
                    ' bovines give 30.00.
                    If _Cotis.TauxMouvementElectronique = 0 Then
                        If _Cotis.AdherantNotificationElectronique Then
                            _InfoRemise = "Avec {0} de notifications saisies par internet, vous ne bénéficiez pas de la réduction de cotisation qui aurait représenté {1:C2} HT cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique, _Cotis.NombreBovins * 0.2D)
                        Else
                            _InfoRemise = "N'étant pas inscrit à un service de déclaration par voie électronique, vous ne bénéficiez pas de la remise de cotisation. Cette remise aurait représenté {0:C2} HT cette année.".ToFormat(_Cotis.NombreBovins * 0.2D)
                        End If
                    ElseIf _Cotis.TauxMouvementElectronique > 0 And CDbl(_Cotis.TauxMouvementElectronique) < _TypeCotis.TauxMinRemiseNotifElectronique / 100 Then
                        If _Cotis.AvecRemiseNotifElectronique Then
                            _InfoRemise = "Malgré seulement {0} de notifications saisies par internet, vous bénéficiez exceptionnellement de la réduction de cotisation qui représente {1:C2} HT cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique, _Cotis.NombreBovins * 0.2D)
                        Else
                            _InfoRemise = "Avec {0} de notifications saisies par internet, vous ne bénéficiez pas de la réduction de cotisation qui aurait représenté {1:C2} HT cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique, _Cotis.NombreBovins * 0.2D)
                        End If
                    ElseIf CDbl(_Cotis.TauxMouvementElectronique) >= _TypeCotis.TauxMinRemiseNotifElectronique / 100 Then
                        _InfoRemise = "Avec {0} de notifications saisies par internet, vous bénéficiez de la réduction de cotisation qui représente {1:C2} HT cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique, _Cotis.NombreBovins * 0.2D)
                    End If
                    .FormFieldSetValue("InfoRemise", _InfoRemise)

                    ' The contact invitation appears only when no movement was declared
                    ' electronically, with one text per department. For a department other than
                    ' Bas_Rhin or Haut_Rhin the field is not written.
                    If _Cotis.NombreMouvementElectronique = 0 Then
                        Select Case _Departement
                            Case References.Departement.Bas_Rhin ' 67
                                .FormFieldSetValue("InfoContactNotifElec", "Si la réalisation de vos déclarations de mouvements par voie électronique vous intéresse, vous pouvez nous contacter au 03.00.00.00.01 pour plus de renseignements.")

                            Case References.Departement.Haut_Rhin ' 68
                                .FormFieldSetValue("InfoContactNotifElec", "Si la réalisation de vos déclarations de mouvements par voie électronique vous intéresse, vous pouvez nous contacter au 03.00.00.00.02 pour plus de renseignements.")

                        End Select
                    Else
                        .FormFieldSetValue("InfoContactNotifElec", "")
                    End If
                End If

                ' N98 figures appear only in Document1, the model for Bas_Rhin records with
                ' AvecRemboursementN98. The franchise is shown as a deduction, so a franchise of
                ' 12 gives "- 12".
                If _NumModele = NumeroModeleDocument.Document1 Then
                    .FormFieldSetValue("NbTotalN98", _Cotis.NombreTotalN98.ToNumberString(0))
                    .FormFieldSetValue("Franchise", "- {0:N0}".ToFormat(_TypeCotis.FranchiseRemboursementN98))
                    .FormFieldSetValue("NbRemiseN98", _Cotis.NombreRemboursementN98.ToNumberString(0))
                End If

                ' With no CVO data the method shows a critical message and returns False. The
                ' fields already set above stay in the document, and the record is not cancelled.
                If _CalculUBE Is Nothing Then
                    UserMessage.MessageCritical("Erreur chargement C.V.O", "Aucune donnée C.V.O détaillée n'a pu être chargée pour le cheptel {0}.", _NumCheptel)

                    Return False
                End If

                .FormFieldSetValue("NbJVache", _CalculUBE.NombreJoursVache.ToNumberString())
                .FormFieldSetValue("NbJGenisse", _CalculUBE.NombreJoursGenisse.ToNumberString())
                .FormFieldSetValue("NbJMale", _CalculUBE.NombreJoursMale.ToNumberString())
                ' Dividing animal-days by 365.25 gives the average head count over the year; for
                ' example, 7305 cow-days give 20.00 cows.
                .FormFieldSetValue("MoyVache", (_CalculUBE.NombreJoursVache / 365.25).ToNumberString(2))
                .FormFieldSetValue("MoyGenisse", (_CalculUBE.NombreJoursGenisse / 365.25).ToNumberString(2))
                .FormFieldSetValue("MoyMale", (_CalculUBE.NombreJoursMale / 365.25).ToNumberString(2))
                .FormFieldSetValue("UbeVache", _CalculUBE.UbeVache.ToNumberString(2))
                .FormFieldSetValue("UbeAutre", _CalculUBE.UbeAutresBovins.ToNumberString(2))
                ' UbeTotal and UbeTotal2 receive the same sum of cow and other-bovine UBE, so the
                ' total can appear in two places in the template.
                .FormFieldSetValue("UbeTotal", (_CalculUBE.UbeVache + _CalculUBE.UbeAutresBovins).ToNumberString(2))
                .FormFieldSetValue("UbeTotal2", (_CalculUBE.UbeVache + _CalculUBE.UbeAutresBovins).ToNumberString(2))
            End With

            Return True
        End Function

        ''' <summary>
        ''' Shared because it reads neither _Annee nor _NumModele. 2010 has one template, so no
        ''' record is cancelled and no department filter applies. The bovine count is shown with two
        ''' decimals. When the rate is zero, or below the threshold without the exceptional
        ''' discount, the messages state the 0,20 € per bovine rate instead of a computed total.
        ''' </summary>
        Private Shared Function Write2010(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument)) As Boolean
            Dim _Cotis As Facturation.Objets.Cotisation = e.DataEntity
            Dim _Facture As Facture = _Cotis.Facture
            Dim _TypeCotis As TypeCotisation = _Cotis.TypeCotisation
            Dim _CalculUBE As CalculUbe = CalculUbe.Load(New IdentifiantCheptel(_Cotis.NumeroTiers), _Cotis.Annee - 1)
            Dim _NumCheptel As String = _Facture.Tiers.FormattedNumeroTiers
            Dim _InfoRemise As String = String.Empty

            Dim _Departement As References.Departement = _Cotis.NumeroTiers.ToDepartement()

            With e.Document
                .FormFieldSetValue("Cheptel", _NumCheptel)

                ' The "{0:N2}" format shows two decimals, so 150 bovines appear as 150.00 in the
                ' culture's number format.
                .FormFieldSetValue("NbBovins", "{0:N2}".ToFormat(_Cotis.NombreBovins))

                .FormFieldSetValue("NbPapier", _Cotis.NombreMouvementPapier.ToNumberString())
                .FormFieldSetValue("NbElectronique", _Cotis.NombreMouvementElectronique.ToNumberString())
                If _Cotis.NombreMouvementIgnore > 0 Then
                    .FormFieldSetValue("InfoNbIgnore", "+ {0} achats d’animaux étrangers ignorés dans le calcul du taux.".ToFormatInvariant(_Cotis.NombreMouvementIgnore))
                Else
                    .FormFieldSetValue("InfoNbIgnore", "")
                End If
                .FormFieldSetValue("TxPapier", _Cotis.LibelleTauxMouvementPapier)
                .FormFieldSetValue("TxElec", _Cotis.LibelleTauxMouvementElectronique)

                ' The thresholds are the same as in Write2009. A rate that matches none of the
                ' three tests leaves _InfoRemise at String.Empty, so the InfoRemise field is
                ' cleared.
                If _Cotis.TauxMouvementElectronique = 0 Then
                    If _Cotis.AdherantNotificationElectronique Then
                        _InfoRemise = "Avec {0} de notifications saisies par internet, vous ne bénéficiez pas de la réduction de cotisation de 0,20 € HT par bovin.".ToFormat(_Cotis.LibelleTauxMouvementElectronique)
                    Else
                        _InfoRemise = "N'étant pas inscrit à un service de déclaration par voie électronique, vous ne bénéficiez pas de la remise de cotisation. Cette remise représente 0,20 € HT par bovin cette année."
                    End If
                ElseIf _Cotis.TauxMouvementElectronique > 0 And CDbl(_Cotis.TauxMouvementElectronique) < _TypeCotis.TauxMinRemiseNotifElectronique / 100 Then
                    If _Cotis.AvecRemiseNotifElectronique Then
                        _InfoRemise = "Malgré seulement {0} de notifications saisies par internet, vous bénéficiez exceptionnellement de la réduction de cotisation qui représente {1:C2} HT cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique, _Cotis.NombreBovins * 0.2D)
                    Else
                        _InfoRemise = "Avec {0} de notifications saisies par internet, vous ne bénéficiez pas de la réduction de cotisation de 0,20 € HT par bovin cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique)
                    End If
                ElseIf CDbl(_Cotis.TauxMouvementElectronique) >= _TypeCotis.TauxMinRemiseNotifElectronique / 100 Then
                    _InfoRemise = "Avec {0} de notifications saisies par internet, vous bénéficiez de la réduction de cotisation qui représente {1:C2} HT cette année.".ToFormat(_Cotis.LibelleTauxMouvementElectronique, _Cotis.NombreBovins * 0.2D)
                End If
                .FormFieldSetValue("InfoRemise", _InfoRemise)

                ' As in 2009, only Bas_Rhin and Haut_Rhin get a contact text when there are no
                ' electronic movements.
                If _Cotis.NombreMouvementElectronique = 0 Then
                    Select Case _Departement
                        Case References.Departement.Bas_Rhin ' 67
                            .FormFieldSetValue("InfoContactNotifElec", "Si la réalisation de vos déclarations de mouvements par voie électronique vous intéresse, vous pouvez nous contacter au 03.00.00.00.01 pour plus de renseignements.")

                        Case References.Departement.Haut_Rhin ' 68
                            .FormFieldSetValue("InfoContactNotifElec", "Si la réalisation de vos déclarations de mouvements par voie électronique vous intéresse, vous pouvez nous contacter au 03.00.00.00.02 pour plus de renseignements.")

                    End Select
                Else
                    .FormFieldSetValue("InfoContactNotifElec", "")
                End If

                ' Returning False here makes OnDocumentBeginWriteData set e.Handled to False,
                ' while the fields written above remain in the document.
                If _CalculUBE Is Nothing Then
                    UserMessage.MessageCritical("Erreur chargement C.V.O", "Aucune donnée C.V.O détaillée n'a pu être chargée pour le cheptel {0}.", _NumCheptel)

                    Return False
                End If
                .FormFieldSetValue("NbJVache", _CalculUBE.NombreJoursVache.ToNumberString())
                .FormFieldSetValue("NbJGenisse", _CalculUBE.NombreJoursGenisse.ToNumberString())
                .FormFieldSetValue("NbJMale", _CalculUBE.NombreJoursMale.ToNumberString())
                ' Same conversion as in 2009: each day count divided by 365.25, shown with two
                ' decimals.
                .FormFieldSetValue("MoyVache", (_CalculUBE.NombreJoursVache / 365.25).ToNumberString(2))
                .FormFieldSetValue("MoyGenisse", (_CalculUBE.NombreJoursGenisse / 365.25).ToNumberString(2))
                .FormFieldSetValue("MoyMale", (_CalculUBE.NombreJoursMale / 365.25).ToNumberString(2))
                .FormFieldSetValue("UbeVache", _CalculUBE.UbeVache.ToNumberString(2))
                .FormFieldSetValue("UbeAutre", _CalculUBE.UbeAutresBovins.ToNumberString(2))
                .FormFieldSetValue("UbeTotal", (_CalculUBE.UbeVache + _CalculUBE.UbeAutresBovins).ToNumberString(2))
                .FormFieldSetValue("UbeTotal2", (_CalculUBE.UbeVache + _CalculUBE.UbeAutresBovins).ToNumberString(2))
            End With

            Return True
        End Function

        ''' <summary>
        ''' Resetting needs no work for this document: form fields are not cleared, and the entry is
        ''' only marked handled after the base call.
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(e As DocumentWriteDataEventArgs(Of Cotisation, WordDocument))
            MyBase.OnDocumentResetWrittenData(e)

            e.Handled = True
        End Sub
#End Region

    End Class

End Namespace
