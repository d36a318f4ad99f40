' Receipt group for milking-machine checks; beyond the code and title shown, behaviour is
' inherited from Grp_BaseRecu.
Imports GallaTor.Objets.References
Imports Lordaren.Facturation.Editions.Documents.Quarelia
Imports Lordaren.Facturation.Objets

Namespace Editions.GroupeDocuments.Quarelia

    Friend NotInheritable Class Grp_Recu_ControleMat
        Inherits Grp_BaseRecu

        Public Sub New(ByVal services As IServiceProvider , ByVal annee As Annee)
            ' Forwards services and year without adding any document itself.
            MyBase.New(services , annee)
        End Sub

        Public Overrides ReadOnly Property CodeModele() As Integer
            Get
                ' Sits next to 24101 of the milk-recording receipt; each receipt subclass here
                ' returns a different value.
                Return 24102
            End Get
        End Property

        Public Overrides ReadOnly Property Titre() As String
            Get
                Return "Reçu - Contrôle Machine à traire"
            End Get
        End Property

    End Class

End Namespace
