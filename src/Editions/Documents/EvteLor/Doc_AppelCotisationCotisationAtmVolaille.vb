Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.EvteLor

    ''' <summary>
    ''' Only usable on Windows from version 6.1.7600 onward.
    ''' </summary>
    <Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Doc_AppelCotisationCotisationAtmVolaille
        Inherits Doc_BaseAppelCotisationCotisationAtmVolaille

        Private ReadOnly _Annee As GallaTor.Objets.References.Annee
        Private ReadOnly _NumModele As NumeroModeleDocument

        Public Sub New(ByVal services As IServiceProvider,
                       ByVal nombreExemplaires As Int32,
                       ByVal annee As GallaTor.Objets.References.Annee,
                       ByVal numModele As NumeroModeleDocument)
            ' numModele is passed to the base as well. Here it only picks the description label.
            MyBase.New(services, nombreExemplaires, numModele)

            ArgumentNullException.ThrowIfNull(annee, NameOf(annee))

            _Annee = annee
            _NumModele = numModele
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                ' Campaigns up to 2010 get the error label. Model 1 is Chair, model 2 is Label,
                ' and any other model gets the generic title.
                If _Annee > 2010 Then

                    If _NumModele = NumeroModeleDocument.Document1 Then
                        Return "Appel Cotisation ATM Volaille Chair - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                        Return "Appel Cotisation ATM Volaille Label - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    Else
                        Return "Appel Cotisation ATM Volaille - Année {0}".ToFormatInvariant(_Annee.Notation4Chiffres)
                    End If

                End If

                Return "!! ERROR !!"
            End Get
        End Property

        ''' <inheritdoc/>
        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            ' NB: En 2018, il s'est avéré qu'il fallait séparer le modèle de la Suite.
            '   => On ne sait pas prévoir à l'avance quand cela aura lieu, donc on a introduit un seuil modifiable facilement, par n'importe quel utilisateur dans le code.
            If _Annee < 2018 Then
                ' Campaigns before 2018 use the first template and 2018 onward the v2019 one. For
                ' example, 2017 gives COTIS_VELVOTEC_Facture.doc and 2018 gives
                ' COTIS_VELVOTEC_Facture_v2019.doc.
                e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "COTIS_VELVOTEC_Facture.doc")
            Else
                e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "COTIS_VELVOTEC_Facture_v2019.doc")
            End If

        End Sub

    End Class

End Namespace
