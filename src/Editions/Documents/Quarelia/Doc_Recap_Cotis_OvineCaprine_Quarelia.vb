' Builds a 2009 recap of the sheep and goat cotisation call in two template variants, 67 and 68,
' chosen by the NumeroModeleDocument passed in. For 2009, the load handler picks that variant's
' template under Cotisation/2009, and the write handler fills the header, a census message, and
' the counts and UBE values for each species. For any other year, Description returns the error
' text, no template is chosen here, and begin-write leaves Handled unchanged. Write2009 also
' routes each cotisation to one variant by department and cancels it on the other.
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.Quarelia

    Friend NotInheritable Class Doc_Recap_Cotis_OvineCaprine_Quarelia
        Inherits LordarenWordDocument(Of Cotisation)

        Private ReadOnly _Annee As GallaTor.Objets.References.Annee
        Private ReadOnly _NumModele As NumeroModeleDocument

        Public Sub New(ByVal services As IServiceProvider,
                       ByVal nombreExemplaires As Int32,
                       ByVal annee As GallaTor.Objets.References.Annee,
                       ByVal numModele As NumeroModeleDocument)
            MyBase.New(services, nombreExemplaires)

            ArgumentNullException.ThrowIfNull(annee, NameOf(annee))

            _Annee = annee
            _NumModele = numModele
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                ' Only 2009 with Document1 or Document2 gets a title: Document1 gives the "67"
                ' label and Document2 the "68" label. Any other year or model number falls through
                ' to the error text.
                If _Annee = 2009 Then

                    If _NumModele = NumeroModeleDocument.Document1 Then
                        Return "67 - Récapitulatif - Appel Cotisation Ovine/Caprine - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                        Return "68 - Récapitulatif - Appel Cotisation Ovine/Caprine - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    End If

                End If

                Return "!! ERROR !!"
            End Get
        End Property

        ''' <inheritdoc/>
        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            Dim cotisDirectory As String = System.IO.Path.Combine(ModeleDirectory.FullName, "Cotisation")

            ' Outside 2009, or for another model number, ModeleFileName keeps whatever value the
            ' base handler set.
            If _Annee = 2009 Then

                If _NumModele = NumeroModeleDocument.Document1 Then
                    e.ModeleFileName = IO.Path.Combine(cotisDirectory, "2009", "COTIS_DALROLOR_67_Récap Cotis 2009 Ovins Caprins.doc")
                    Return
                ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                    e.ModeleFileName = IO.Path.Combine(cotisDirectory, "2009", "COTIS_DALROLOR_68_Récap Cotis 2009 Ovins Caprins.doc")
                    Return
                End If

            End If

        End Sub

        ''' <summary>
        '''   <inheritdoc />
        ''' </summary>
        Protected Overrides Sub OnDocumentBeginWriteData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentBeginWriteData(e)

            ArgumentNullException.ThrowIfNull(e)

            ' This recap is not produced in a replay at the recorded date and time. The event is cancelled and handled
            ' before any field is written.
            If e.ModeEdition = ModeEditionDocument.DateHeureEditionEnregistree Then
                ' Cancel and Handled are both set, so the recap is skipped entirely in this mode,
                ' before any year or department test.
                e.Cancel = True
                e.Handled = True
                Return
            End If

            ' Write2009's return value becomes Handled. It returns True on every path, including
            ' the department cancellations.
            If _Annee = 2009 Then
                e.Handled = Write2009(e)
                Return
            End If

        End Sub

        Private Function Write2009(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument)) As Boolean
            Dim cotis As Cotisation = e.DataEntity

            ' Information Client
            Dim numTiers As String = cotis.Facture.Tiers.FormattedNumeroTiers

            ' Department routing: a Bas_Rhin tiers is printed only with Document1, and any other
            ' tiers only with Document2. Running both models over the same cotisations therefore
            ' prints each cotisation once. On a mismatch, this cotisation is cancelled but still
            ' reported as handled.
            If cotis.NumeroTiers.ToDepartement = GallaTor.Objets.References.Departement.Bas_Rhin Then

                If _NumModele = NumeroModeleDocument.Document1 Then
                    ' OK, go
                Else
                    e.Cancel = True
                    Return True
                End If

            ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                ' Ok, Go
            Else
                e.Cancel = True
                Return True

            End If

            With e.Document

                .FormFieldSetValue("Cheptel", numTiers)

                .FormFieldSetValue("Annee1", cotis.Annee.Notation4Chiffres)
                .FormFieldSetValue("Annee2", cotis.Annee.Notation4Chiffres)
                ' Annee3 shows the year before the cotisation year. For example, a 2009 cotisation
                ' puts 2009 in Annee1 and Annee2 and 2008 in Annee3.
                .FormFieldSetValue("Annee3", (cotis.Annee - 1).Notation4Chiffres)

                Dim infoRecens As String
                ' Three message cases. With the flat-fee flag and no census year, the first text
                ' is used and takes no year. With the flag and a census year, the second text is
                ' formatted with that year. Without the flag, the third text is formatted with the
                ' census year.
                If cotis.AvecForfaitCvoOC Then
                    If cotis.AnneeRecensementOC Is Nothing Then
                        infoRecens = "A ce jour, aucun recensement ne nous a été transmis pour votre cheptel. Votre C.V.O Equarissage est par cons�quent bas�e sur un forfait de 3,00 € HT."
                    Else
                        infoRecens = "A ce jour, le dernier recensement que vous nous avez transmis correspond � l'ann�e {0}. Cependant, ce recensement ne comportant ni reproducteurs, ni animaux engraiss�s, vous �tes redevable d'un forfait de 3,00 € HT.".ToFormat(cotis.AnneeRecensementOC.Notation4Chiffres)
                    End If
                Else
                    infoRecens = "A ce jour, le dernier recensement que vous nous avez transmis correspond � l'ann�e {0}. Le calcul du nombre d'UBE � partir de ce recensement est d�taill� ci-dessous.".ToFormat(cotis.AnneeRecensementOC.Notation4Chiffres)
                End If
                .FormFieldSetValue("InfoDernierRec", infoRecens)

                ' Head counts are printed with no decimals, and the UBE values below with two.
                .FormFieldSetValue("REOVLA", cotis.OvinsLaitReproducteurs.ToNumberString(0))
                .FormFieldSetValue("REOVVI", cotis.OvinsViandeReproducteurs.ToNumberString(0))
                .FormFieldSetValue("ENGOVI", cotis.OvinsEngraissesAnneePassee.ToNumberString(0))
                .FormFieldSetValue("REOV", cotis.TotalOvinsReproducteurs.ToNumberString(0))

                .FormFieldSetValue("UbeRepOv", cotis.UbeOvinsReproducteurs.ToNumberString(2))
                .FormFieldSetValue("UbeEngOv", cotis.UbeOvinsEngraissement.ToNumberString(2))
                .FormFieldSetValue("UbeOvi", cotis.UbeTotalOvins.ToNumberString(2))

                .FormFieldSetValue("RECALA", cotis.CaprinsLaitReproducteurs.ToNumberString(0))
                .FormFieldSetValue("RECAVI", cotis.CaprinsViandeReproducteurs.ToNumberString(0))
                .FormFieldSetValue("ENGCAP", cotis.CaprinsEngraissesAnneePassee.ToNumberString(0))
                .FormFieldSetValue("RECA", cotis.TotalCaprinsReproducteurs.ToNumberString(0))

                .FormFieldSetValue("UbeRepCa", cotis.UbeCaprinsReproducteurs.ToNumberString(2))
                .FormFieldSetValue("UbeEngCa", cotis.UbeCaprinsEngraissement.ToNumberString(2))
                .FormFieldSetValue("UbeCap", cotis.UbeTotalCaprins.ToNumberString(2))

            End With

            Return True

        End Function

        ''' <summary>
        '''   <inheritdoc/>
        ''' </summary>
        Protected Overrides Sub OnDocumentResetWrittenData(ByVal e As DocumentWriteDataEventArgs(Of Cotisation, GallaTor.Office.Interop.WordDocument))
            MyBase.OnDocumentResetWrittenData(e)
            ' Reset only marks the event handled, because this recap sets form fields and adds no
            ' table rows.
            e.Handled = True
        End Sub

    End Class

End Namespace
