Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports Lordaren.Core.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Documents.EvteLor

    ''' <summary>
    ''' Accounting copy of the poultry levy call. It has the same platform restriction and model
    ''' handling as the notice, but its own templates.
    ''' </summary>
    <Runtime.Versioning.UnsupportedOSPlatform("windows")>
    <Runtime.Versioning.SupportedOSPlatform("windows6.1.7600")>
    Friend NotInheritable Class Doc_AppelCotisationCotisationAtmVolailleCopie
        Inherits Doc_BaseAppelCotisationCotisationAtmVolaille

        Private ReadOnly _Annee As GallaTor.Objets.References.Annee
        Private ReadOnly _NumModele As NumeroModeleDocument

        Public Sub New(ByVal services As IServiceProvider,
                       ByVal nombreExemplaires As Int32,
                       ByVal an As GallaTor.Objets.References.Annee,
                       ByVal numModele As NumeroModeleDocument)
            MyBase.New(services, nombreExemplaires, numModele)

            _NumModele = numModele
            _Annee = an
        End Sub

        Public Overrides ReadOnly Property Description As String
            Get
                ' Same year and model rules as the notice, with the "(Copie compta.)" suffix
                ' added.
                If _Annee > 2010 Then

                    If _NumModele = NumeroModeleDocument.Document1 Then
                        Return "Appel Cotisation ATM Volaille Chair - Année {0} (Copie compta.)".ToFormatInvariant(_Annee.Notation4Chiffres)
                    ElseIf _NumModele = NumeroModeleDocument.Document2 Then
                        Return "Appel Cotisation ATM Volaille Label - Année {0} (Copie compta.)".ToFormatInvariant(_Annee.Notation4Chiffres)
                    Else
                        Return "Appel Cotisation ATM Volaille - Année {0} (Copie compta.)".ToFormatInvariant(_Annee.Notation4Chiffres)
                    End If

                End If

                Return "!! ERROR !!"
            End Get
        End Property

        ''' <summary>
        '''   <inheritdoc />
        ''' </summary>
        Protected Overrides Sub OnLoadingDocuments(ByVal e As LoadingDocumentsInteropEventArgs)
            MyBase.OnLoadingDocuments(e)

            ArgumentNullException.ThrowIfNull(e)

            ' NB: En 2018, il s'est avéré qu'il fallait séparer le modèle de la Suite.
            '   => On ne sait pas prévoir à l'avance quand cela aura lieu, donc on a introduit un seuil modifiable facilement, par n'importe quel utilisateur dans le code.
            If _Annee < 2018 Then
                ' This 2018 threshold must stay equal to the notice's. Otherwise a campaign's
                ' accounting copy and its notice come from different template generations. For
                ' example, 2018 gives COTIS_VELVOTEC_Facture_CopieCompta_v2019.doc.
                e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "COTIS_VELVOTEC_Facture_CopieCompta.doc")
            Else
                e.ModeleFileName = IO.Path.Combine(ModeleDirectory.FullName, "Cotisation", "COTIS_VELVOTEC_Facture_CopieCompta_v2019.doc")
            End If

        End Sub

    End Class
End Namespace
