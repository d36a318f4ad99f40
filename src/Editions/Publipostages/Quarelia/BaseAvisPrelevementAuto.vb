Option Strict On
Option Explicit On

Imports GallaTor.Objets
Imports GallaTor.Objets.Editions
Imports Lordaren.Facturation.Objets

Namespace Editions.Publipostages.Quarelia

#Region " Classe de base MONO GROUPE (surtout Facture - mais Cotisation encore utilisé en no-recto verso) - AVIS de PRELEVEMENT AUTOMATIQUE "

''' <summary>
''' Single-group edition of direct-debit notices, one invoice at a time. An invoice qualifies only
''' if it is a direct-debit invoice of the edition's year and its notice has no edition date yet.
''' Subclasses add their own filters in front of these.
''' </summary>
Public MustInherit Class BaseAvisPrelevementAuto
    Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Facture)
    Implements IEditionPonctuelle(Of Facture)

#Region "Constructeurs"

    ''' <summary>
    ''' Construit une instance de <see cref="BaseAvisPrelevementAuto"/> avec les valeurs par d�faut.
    ''' </summary>
    ''' <param name="uniqueGroup">La d�finition du groupe de documents publipostable unique support� par cette �dition. Ne peut pas �tre <c>Nothing</c>.</param>
    ''' <exception cref="ArgumentNullException">Lev�e si <paramref name="uniqueGroup" /> vaut <c>Nothing</c>.</exception>
    Protected Sub New(uniqueGroup As Facturation.Editions.GroupeDocuments.FacturationBaseGroupeDocument(Of Facture))
        MyBase.New(uniqueGroup)
    End Sub

#End Region

#Region "Impl�mentation des membres d'ElevageFacturationBaseMonoGroupPublipostage(Of Facture)"

    Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function LoadEntity(edit As IEditHisto) As Facture
        ArgumentNullException.ThrowIfNull(edit)
        ' CType throws InvalidCastException when the history entry is not an EditHistoFact. The
        ' notice is printed for the linked invoice.
        Return CType(edit, EditHistoFact).LinkedFacture
    End Function

    ''' <summary>
    ''' Indique, pour les �dition avec plusieurs groupes de documents, si l'utilisateur est autoris� � choisir le groupe � imprimer lors d'une �dition � l'unit� ou en masse.<br />
    ''' Le fait que cette propri�t� retourne <c>False</c> pour une �dition d'un type TypeEdition multi-groupes entra�ne que le contr�leur va charger toutes les entit�s (cf. propri�t�s <c>Entities</c>, <c>EntitiesCount</c>, <c>EntitiesAsCollection</c> et <c>EntitiesAsList</c> du contr�leur) dans TOUS les groupes de documents.
    ''' </summary>
    Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
        Get
            ' With a single group there is nothing to choose. The controller loads every entity
            ' into that one group.
            Return False
        End Get
    End Property

    Public Overloads Sub AjouterElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).AjouterElement
        InternalAjouterElement(entity)
    End Sub

    Protected Overrides Function CheckElementValidity(entity As Facture) As Boolean
        ArgumentNullException.ThrowIfNull(entity)

        If entity.TypeFacture <> CSTTypeFacture.Prelevement Then
            Return False
        End If

        ' Years are matched on their two-digit notation, not on the full value.
        If entity.Annee.Notation2Chiffres <> Me.Annee.Notation2Chiffres Then
            Return False
        End If

        ' An invoice whose notice already has an edition date is rejected, so this edition does
        ' not take the same notice again.
        If entity.DateEditionAvisPrelevement <> Nothing Then
            Return False
        End If

        ' The base checks run last, only once the type, year and date filters have passed.
        Return MyBase.CheckElementValidity(entity)
    End Function

    Public Overloads Sub SupprimerElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).SupprimerElement
        InternalSupprimerElement(entity)
    End Sub

#End Region

End Class

#End Region

#Region " Classe de base MONO GROUPE - AVIS de PRELEVEMENT AUTOMATIQUE COTISATION "
''' <summary>
''' Repr�sente un package contenant des publipostages de Facture uniquement de type Cotisation ou d'actions implicites, � appliquer sur une entit� de type Cotisation.
''' </summary>
Public MustInherit Class BaseAvisPrelevementAutoCotisation
    Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Cotisation)
    Implements IEditionPonctuelle(Of Cotisation)
    Implements IEditionPonctuelle(Of Facture)

#Region "Constructeurs"

    ''' <summary>
    ''' Construit une instance de <see cref="BaseAvisPrelevementAutoCotisation"/> avec les valeurs par d�faut.
    ''' </summary>
    ''' <param name="uniqueGroup">La d�finition du groupe de documents publipostable unique support� par cette �dition. Ne peut pas �tre <c>Nothing</c>.</param>
    ''' <exception cref="ArgumentNullException">Lev�e si <paramref name="uniqueGroup" /> vaut <c>Nothing</c>.</exception>
    Protected Sub New(uniqueGroup As Facturation.Editions.GroupeDocuments.FacturationBaseGroupeDocument(Of Cotisation))
        ' Same rules as the invoice version, but the edition's elements are the cotisations
        ' attached to the invoices.
        MyBase.New(uniqueGroup)
    End Sub

#End Region

#Region "Impl�mentation des membres d'ElevageFacturationBaseMonoGroupPublipostage(Of Cotisation)"

    Protected Overrides Function LoadEntity(edit As IEditHisto) As Cotisation
        ArgumentNullException.ThrowIfNull(edit)
        ' The edition works on the cotisation of the linked invoice, not on the invoice itself.
        ' CType throws InvalidCastException for any other history type.
        Return CType(edit, EditHistoFact).LinkedFacture.ComplementCotisation
    End Function

    ''' <summary>
    ''' Indique, pour les �dition avec plusieurs groupes de documents, si l'utilisateur est autoris� � choisir le groupe � imprimer lors d'une �dition � l'unit� ou en masse.<br />
    ''' Le fait que cette propri�t� retourne <c>False</c> pour une �dition d'un type TypeEdition multi-groupes entra�ne que le contr�leur va charger toutes les entit�s (cf. propri�t�s <c>Entities</c>, <c>EntitiesCount</c>, <c>EntitiesAsCollection</c> et <c>EntitiesAsList</c> du contr�leur) dans TOUS les groupes de documents.
    ''' </summary>
    Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overloads Sub AjouterElement(entity As Cotisation) Implements IEditionPonctuelle(Of Cotisation).AjouterElement
        InternalAjouterElement(entity)
    End Sub

    Protected Overrides Function CheckElementValidity(entity As Cotisation) As Boolean
        ArgumentNullException.ThrowIfNull(entity)

        If entity.TypeFacture <> CSTTypeFacture.Prelevement Then
            Return False
        End If

        If entity.Annee.Notation2Chiffres <> Me.Annee.Notation2Chiffres Then
            Return False
        End If

        ' Type and year are read from the cotisation itself, but the notice date is read through
        ' its Facture.
        If entity.Facture.DateEditionAvisPrelevement <> Nothing Then
            Return False
        End If

        Return MyBase.CheckElementValidity(entity)
    End Function

    Public Overloads Sub SupprimerElement(entity As Cotisation) Implements IEditionPonctuelle(Of Cotisation).SupprimerElement
        InternalSupprimerElement(entity)
    End Sub

#End Region

#Region "Impl�mentation de IEditionPonctuelle(Of Facture)"

    Public Overloads Sub AjouterElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).AjouterElement
        ArgumentNullException.ThrowIfNull(entity)
        ' An invoice is added through its ComplementCotisation. Adding by invoice or by cotisation
        ' therefore fills the same list of cotisations.
        InternalAjouterElement(entity.ComplementCotisation)
    End Sub

    ''' <summary>
    ''' This is an overload, not an override, so the base validation never calls it and keeps using
    ''' the Cotisation version. It runs the same three checks on the invoice, then passes its
    ''' ComplementCotisation to the base check.
    ''' </summary>
    Protected Overloads Function CheckElementValidity(entity As Facture) As Boolean
        ArgumentNullException.ThrowIfNull(entity)

        If entity.TypeFacture <> CSTTypeFacture.Prelevement Then
            Return False
        End If

        If entity.Annee.Notation2Chiffres <> Me.Annee.Notation2Chiffres Then
            Return False
        End If

        If entity.DateEditionAvisPrelevement <> Nothing Then
            Return False
        End If

        Return MyBase.CheckElementValidity(entity.ComplementCotisation)
    End Function

    Public Overloads Sub SupprimerElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).SupprimerElement
        ArgumentNullException.ThrowIfNull(entity)
        ' Removes the same ComplementCotisation that AjouterElement(Facture) added.
        InternalSupprimerElement(entity.ComplementCotisation)
    End Sub

#End Region

End Class
#End Region

#Region " Classe de base MONO GROUPE - RECU "

''' <summary>
''' Single-group receipt edition. An invoice qualifies only if it is a receipt of the edition's year
''' and has no receipt edition date yet.
''' </summary>
Public MustInherit Class BaseRecu
    Inherits ElevageFacturationBaseMonoGroupPublipostage(Of Facture)
    Implements IEditionPonctuelle(Of Facture)

#Region "Constructeurs"

    ''' <summary>
    ''' Construit une instance de <see cref="BaseRecu"/> avec les valeurs par d�faut.
    ''' </summary>
    ''' <param name="uniqueGroup">La d�finition du groupe de documents publipostable unique support� par cette �dition. Ne peut pas �tre <c>Nothing</c>.</param>
    ''' <exception cref="ArgumentNullException">Lev�e si <paramref name="uniqueGroup" /> vaut <c>Nothing</c>.</exception>
    Protected Sub New(uniqueGroup As Facturation.Editions.GroupeDocuments.FacturationBaseGroupeDocument(Of Facture))
        MyBase.New(uniqueGroup)
    End Sub

#End Region

#Region "Impl�mentation des membres d'ElevageFacturationBaseMonoGroupPublipostage(Of Facture)"

    Protected Overrides ReadOnly Property OpenExternalApplicationOnEachElement As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Function LoadEntity(edit As IEditHisto) As Facture
        ArgumentNullException.ThrowIfNull(edit)
        Return CType(edit, EditHistoFact).LinkedFacture
    End Function

    ''' <summary>
    ''' Indique, pour les �dition avec plusieurs groupes de documents, si l'utilisateur est autoris� � choisir le groupe � imprimer lors d'une �dition � l'unit� ou en masse.<br />
    ''' Le fait que cette propri�t� retourne <c>False</c> pour une �dition d'un type TypeEdition multi-groupes entra�ne que le contr�leur va charger toutes les entit�s (cf. propri�t�s <c>Entities</c>, <c>EntitiesCount</c>, <c>EntitiesAsCollection</c> et <c>EntitiesAsList</c> du contr�leur) dans TOUS les groupes de documents.
    ''' </summary>
    Protected Overrides ReadOnly Property AllowChooseDocuments As Boolean
        Get
            ' Unlike the direct-debit bases, the receipt edition lets the user choose the document
            ' group.
            Return True
        End Get
    End Property

    Public Overloads Sub AjouterElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).AjouterElement
        InternalAjouterElement(entity)
    End Sub

    Protected Overrides Function CheckElementValidity(entity As Facture) As Boolean
        ArgumentNullException.ThrowIfNull(entity)

        If entity.TypeFacture <> CSTTypeFacture.Recu Then
            Return False
        End If

        If entity.Annee.Notation2Chiffres <> Me.Annee.Notation2Chiffres Then
            Return False
        End If

        ' A receipt that already has an edition date is rejected, so this edition does not take it
        ' a second time.
        If entity.DateEditionRecu <> Nothing Then
            Return False
        End If

        Return MyBase.CheckElementValidity(entity)
    End Function

    Public Overloads Sub SupprimerElement(entity As Facture) Implements IEditionPonctuelle(Of Facture).SupprimerElement
        InternalSupprimerElement(entity)
    End Sub

#End Region

End Class

#End Region

End Namespace
