Imports System.IO
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.GroupeDocuments

Namespace Editions.Publipostages

    ''' <summary>
    ''' An edition of billing documents: its entities are added one by one after a validity check,
    ''' or from their edition history; a run in a mode fills every document of its groups for each
    ''' entity, writes the result and records the edition in the history.
    ''' </summary>
    Public MustInherit Class FacturationBasePublipostage(Of T As Class)
        Implements IEditionPonctuelle(Of T)

        Private ReadOnly _Elements As New List(Of T)
        Private ReadOnly _Historiques As New Dictionary(Of T, IEditHisto)

        Protected Sub New(services As IServiceProvider, annee As Annee)
            ArgumentNullException.ThrowIfNull(annee)
            Me.Services = services
            Me.Annee = annee
        End Sub

        Protected ReadOnly Property Services As IServiceProvider
        Protected ReadOnly Property Annee As Annee

        Public MustOverride ReadOnly Property CodeModele As Integer
        Public MustOverride ReadOnly Property Titre As String
        Public MustOverride ReadOnly Property TypeDocument As TypeDocEdit
        Public MustOverride ReadOnly Property Annees As AnneeCollection
        Public MustOverride ReadOnly Property CodeOrganisme As String
        Public MustOverride ReadOnly Property ShowInList As Boolean
        Public MustOverride ReadOnly Property HasReedition As Boolean
        Protected MustOverride ReadOnly Property AllowChooseDocuments As Boolean

        ''' <summary>
        ''' True writes one output document per entity rather than one for the whole run.
        ''' </summary>
        Protected Overridable ReadOnly Property OpenExternalApplicationOnEachElement As Boolean
            Get
                Return False
            End Get
        End Property

        Protected MustOverride Function LoadEntity(edit As IEditHisto) As T

        ''' <summary>
        ''' The groups of documents printed in that mode, in order.
        ''' </summary>
        Protected MustOverride Function GroupesDocuments(mode As ModeEditionDocument) As IEnumerable(Of FacturationBaseGroupeDocument(Of T))

        ''' <summary>
        ''' Called before the documents are printed; editions warn about the printer they need.
        ''' </summary>
        Protected Overridable Sub PromptUserBeforePrinterChoice(mode As ModeEditionDocument)
        End Sub

        Public ReadOnly Property Elements As IReadOnlyList(Of T)
            Get
                Return _Elements
            End Get
        End Property

        ''' <summary>
        ''' The base check: an entity is taken once.
        ''' </summary>
        Protected Overridable Function CheckElementValidity(entity As T) As Boolean
            Return entity IsNot Nothing AndAlso Not _Elements.Contains(entity)
        End Function

        Protected Sub InternalAjouterElement(entity As T)
            If CheckElementValidity(entity) Then
                _Elements.Add(entity)
            Else
                GallaTor.UI.Core.UserMessage.MessageWarning(Titre, $"{If(entity?.ToString(), "L'élément")} n'est pas valide pour cette édition.")
            End If
        End Sub

        Protected Sub InternalSupprimerElement(entity As T)
            _Elements.Remove(entity)
            _Historiques.Remove(entity)
        End Sub

        Private Sub AjouterElement(entity As T) Implements IEditionPonctuelle(Of T).AjouterElement
            InternalAjouterElement(entity)
        End Sub

        Private Sub SupprimerElement(entity As T) Implements IEditionPonctuelle(Of T).SupprimerElement
            InternalSupprimerElement(entity)
        End Sub

        ''' <summary>
        ''' Adds the entity of a history entry, whose editions a re-edition shows.
        ''' </summary>
        Public Sub AjouterElementHistorique(edit As IEditHisto)
            ArgumentNullException.ThrowIfNull(edit)
            Dim entity As T = LoadEntity(edit)
            If entity Is Nothing Then Throw New ArgumentException("L'entité de cet historique n'existe plus.", NameOf(edit))
            If Not _Elements.Contains(entity) Then _Elements.Add(entity)
            _Historiques(entity) = edit
        End Sub

        ''' <summary>
        ''' Records the reply to the last letter sent for each element.
        ''' </summary>
        Protected Sub InternalEnregistreReponse(codeReponse As String)
            For Each entity As T In _Elements
                EditHistoFact.Charger(entity, TypeDocument)?.EnregistrerReponse(codeReponse)
            Next
        End Sub

        ''' <summary>
        ''' The elements become the entities of the department whose last letter of this edition and
        ''' year got no reply.
        ''' </summary>
        Protected Sub InternalFacturationRechercheNonReponse(dept As Departement)
            Rechercher(EditHistoFact.Rechercher(TypeDocument, CodeModele, Annee, dept, Date.MaxValue, 0))
        End Sub

        ''' <summary>
        ''' The elements become the entities (at most maxRecords, all for 0) whose last letter of
        ''' this edition and year got no reply and was sent at least nbJoursDernierEnvoi days ago.
        ''' </summary>
        Protected Sub InternalFacturationRechercheRelance(maxRecords As Integer, nbJoursDernierEnvoi As Integer)
            Rechercher(EditHistoFact.Rechercher(TypeDocument, CodeModele, Annee, Nothing, Date.Now.AddDays(-nbJoursDernierEnvoi), maxRecords))
        End Sub

        Private Sub Rechercher(historiques As IEnumerable(Of EditHistoFact))
            InternalRemplacerElements(Enumerable.Empty(Of T)())
            For Each histo As EditHistoFact In historiques
                AjouterElementHistorique(histo)
            Next
        End Sub

        ''' <summary>
        ''' The elements become these entities, without the validity check.
        ''' </summary>
        Protected Sub InternalRemplacerElements(entities As IEnumerable(Of T))
            _Elements.Clear()
            _Historiques.Clear()
            _Elements.AddRange(entities.Distinct())
        End Sub

        Protected Sub InternalAjouterElementRelance(edit As BaseEditHisto)
            AjouterElementHistorique(edit)
        End Sub

        Protected Sub InternalSupprimerElementRelance(edit As BaseEditHisto)
            InternalSupprimerElement(LoadEntity(edit))
        End Sub

        ''' <summary>
        ''' Runs the edition: a first edition records rank 0, or the next rank when the entity was
        ''' already edited, as a reminder does; any other mode records nothing and shows the first
        ''' edition as recorded (Reedition and its other names) or the last one. An entity never
        ''' edited is not re-edited, nor is any entity of an edition without re-edition. Returns the
        ''' files written.
        ''' </summary>
        Public Function Editer(mode As ModeEditionDocument) As IReadOnlyList(Of String)
            Dim reedition As Boolean = (mode <> ModeEditionDocument.Normal AndAlso mode <> ModeEditionDocument.Rappel)
            If reedition AndAlso Not HasReedition Then
                GallaTor.UI.Core.UserMessage.MessageWarning(Titre, $"Cette édition ne se réédite pas (mode {mode}).")
                Return New List(Of String)
            End If
            Dim vues As New Dictionary(Of T, EditHistoView)
            Dim aEnregistrer As New List(Of T)
            For Each entity As T In _Elements
                Dim histo As IEditHisto = EditHistoFact.Charger(entity, TypeDocument)
                If reedition Then histo = If(_Historiques.GetValueOrDefault(entity), histo)
                If Not reedition Then
                    vues(entity) = New EditHistoView(If(histo Is Nothing, CByte(0), CByte(histo.EditHistoViewCollection.Last().Rang + 1)), Date.Now)
                    aEnregistrer.Add(entity)
                ElseIf histo Is Nothing Then
                    GallaTor.UI.Core.UserMessage.MessageWarning(Titre, $"{entity} n'a jamais été édité : il n'y a rien à rééditer.")
                Else
                    vues(entity) = If(mode = ModeEditionDocument.Reedition, histo.EditHistoViewCollection.First(), histo.EditHistoViewCollection.Last())
                End If
            Next
            Dim entites As List(Of T) = _Elements.Where(Function(x) vues.ContainsKey(x)).ToList()

            Dim groupes As List(Of FacturationBaseGroupeDocument(Of T)) = GroupesDocuments(mode).ToList()
            If entites.Count > 0 AndAlso groupes.Count > 0 Then PromptUserBeforePrinterChoice(mode)
            Dim textes As New Dictionary(Of T, Text.StringBuilder)
            For Each groupe As FacturationBaseGroupeDocument(Of T) In groupes
                For Each document In groupe.Documents
                    Using document
                        For Each entity As T In entites
                            Dim texte As String = document.Fusionner(entity, mode, vues(entity))
                            If texte Is Nothing Then Continue For
                            If Not textes.ContainsKey(entity) Then textes(entity) = New Text.StringBuilder
                            For i As Integer = 1 To document.NombreExemplaires
                                textes(entity).AppendLine($"===== {document.Description} =====").Append(texte)
                            Next
                        Next
                    End Using
                Next
            Next

            Dim fichiers As New List(Of String)
            Dim produits As List(Of T) = entites.Where(Function(x) textes.ContainsKey(x)).ToList()
            If produits.Count > 0 Then
                Directory.CreateDirectory(Parametres.DossierSortie)
                Dim nom As String = Path.Combine(Parametres.DossierSortie, $"{CodeModele}_{Date.Now:yyyyMMdd-HHmmss-fffffff}")
                If OpenExternalApplicationOnEachElement Then
                    For i As Integer = 0 To produits.Count - 1
                        fichiers.Add($"{nom}_{i + 1}.txt")
                        File.WriteAllText(fichiers.Last(), textes(produits(i)).ToString())
                    Next
                Else
                    fichiers.Add($"{nom}.txt")
                    File.WriteAllText(fichiers.Last(), String.Concat(produits.Select(Function(x) textes(x).ToString())))
                End If
            End If

            For Each entity As T In aEnregistrer.Intersect(produits)
                EditHistoFact.Enregistrer(entity, TypeDocument, CodeModele, CodeOrganisme, Annee, vues(entity))
            Next
            Return fichiers
        End Function

    End Class

    ''' <summary>
    ''' An edition whose groups of documents depend on the mode it runs in; its elements also come
    ''' from a mass search.
    ''' </summary>
    Public MustInherit Class ElevageFacturationBasePublipostage(Of T As Class)
        Inherits FacturationBasePublipostage(Of T)

        Protected Sub New(services As IServiceProvider, annee As Annee)
            MyBase.New(services, annee)
        End Sub

        ''' <summary>
        ''' Handlers add the groups to print in the mode, after those added before them.
        ''' </summary>
        Protected Overridable Sub OnLoadingGroupeDocuments(e As LoadingGroupeDocumentsEventArgs(Of T))
        End Sub

        Protected NotOverridable Overrides Function GroupesDocuments(mode As ModeEditionDocument) As IEnumerable(Of FacturationBaseGroupeDocument(Of T))
            Dim e As New LoadingGroupeDocumentsEventArgs(Of T)(mode)
            OnLoadingGroupeDocuments(e)
            Return e.Groupes.Cast(Of FacturationBaseGroupeDocument(Of T))()
        End Function

        ''' <summary>
        ''' The elements become the result of a mass search.
        ''' </summary>
        Protected Sub InternalRechercheMasseResult(result As IEnumerable(Of T))
            InternalRemplacerElements(If(result, Enumerable.Empty(Of T)()))
        End Sub

        ''' <summary>
        ''' The console has no cursor to change.
        ''' </summary>
        Protected Sub ParentCursorSetHourglass()
        End Sub

        Protected Sub ParentCursorSetDefaut()
        End Sub

        ''' <summary>
        ''' Shows the status of a long task on the console (standard error).
        ''' </summary>
        Protected Sub ParentStatusSetInfo(icon As GallaTor.UI.Core.FormIcons, message As String)
            Console.Error.WriteLine(message)
        End Sub

        Protected Sub ParentResetAllStatusInfo()
        End Sub

    End Class

    ''' <summary>
    ''' An edition with a single group of documents, whose metadata are the edition's.
    ''' </summary>
    Public MustInherit Class ElevageFacturationBaseMonoGroupPublipostage(Of T As Class)
        Inherits FacturationBasePublipostage(Of T)

        Private ReadOnly _Groupe As FacturationBaseGroupeDocument(Of T)

        ''' <param name="uniqueGroup">La définition du groupe de documents publipostable unique supporté par cette édition. Ne peut pas être Nothing.</param>
        ''' <exception cref="ArgumentNullException">Levée si uniqueGroup vaut Nothing.</exception>
        Protected Sub New(uniqueGroup As FacturationBaseGroupeDocument(Of T))
            MyBase.New(Nothing, Verifier(uniqueGroup).Annee)
            _Groupe = uniqueGroup
        End Sub

        Private Shared Function Verifier(uniqueGroup As FacturationBaseGroupeDocument(Of T)) As FacturationBaseGroupeDocument(Of T)
            ArgumentNullException.ThrowIfNull(uniqueGroup)
            Return uniqueGroup
        End Function

        Public Overrides ReadOnly Property CodeModele As Integer
            Get
                Return _Groupe.CodeModele
            End Get
        End Property

        Public Overrides ReadOnly Property Titre As String
            Get
                Return _Groupe.Titre
            End Get
        End Property

        Public Overrides ReadOnly Property TypeDocument As TypeDocEdit
            Get
                Return _Groupe.TypeDocument
            End Get
        End Property

        Public Overrides ReadOnly Property Annees As AnneeCollection
            Get
                Return _Groupe.Annees
            End Get
        End Property

        Public Overrides ReadOnly Property CodeOrganisme As String
            Get
                Return _Groupe.CodeOrganisme
            End Get
        End Property

        Public Overrides ReadOnly Property ShowInList As Boolean
            Get
                Return _Groupe.ShowInList
            End Get
        End Property

        Public Overrides ReadOnly Property HasReedition As Boolean
            Get
                Return _Groupe.HasReedition
            End Get
        End Property

        Protected Overrides Function GroupesDocuments(mode As ModeEditionDocument) As IEnumerable(Of FacturationBaseGroupeDocument(Of T))
            Return {_Groupe}
        End Function

    End Class

End Namespace
