Imports GallaTor.Data
Imports GallaTor.Extensions
Imports GallaTor.Objets.Editions
Imports GallaTor.Objets.References
Imports GallaTor.Office.Interop
Imports Lordaren.Core.Editions
Imports Lordaren.Elevage.Objets.Arsoe
Imports Lordaren.Facturation.Objets
Imports Microsoft.Data.SqlClient

Namespace Global.Lordaren.Elevage.Editions.Documents

    ''' <summary>
    ''' The detailed list of the electronic tags of a herd re-billed for a period: the herd, the
    ''' counts billed and one row per tag ordered in the period (table BOUCLE_ELEC).
    ''' </summary>
    Public MustInherit Class BaseDetailBoucleElecBovin(Of T)
        Inherits LordarenWordDocument(Of T)

        Protected Sub New(services As IServiceProvider, nombreExemplaires As Integer)
            MyBase.New(services, nombreExemplaires)
        End Sub

        ''' <summary>
        ''' Fills the list; False when the herd is not found.
        ''' </summary>
        Protected Function WriteDocument(e As DocumentWriteDataEventArgs(Of T, WordDocument), facture As Facture, identifiantCheptel As IdentifiantCheptel,
                                         periode As Periode, nombreBouclesN10 As Decimal, nombreBouclesR2Elec As Decimal) As Boolean
            ' Only e and periode are checked here; facture and identifiantCheptel are used as
            ' given.
            ArgumentNullException.ThrowIfNull(e)
            ArgumentNullException.ThrowIfNull(periode)
            ' The herd is read as of the last day of the period. When it does not exist, the user
            ' gets a message and the method returns False before any form field or table row is
            ' touched, so the document stays unfilled.
            Dim cheptel As Cheptel = Cheptel.Load(identifiantCheptel, DateOnly.FromDateTime(periode.Fin))
            If cheptel Is Nothing Then
                GallaTor.UI.Core.UserMessage.MessageCritical("Liste des boucles refacturées", "Le cheptel {0} n'existe pas à la fin de la période.", identifiantCheptel)
                Return False
            End If
            ' BETWEEN keeps both ends of the period. DateOnly.FromDateTime drops any time of day
            ' from the bounds. The ORDER BY fixes the row order of the table: by order date, then
            ' by tag number within a date.
            Dim boucles As DataTable = Lordaren.Data.NewInterServicesDataWorker.NewInstance().GetDataTable(Nothing, CommandType.Text,
                "SELECT * FROM BOUCLE_ELEC WHERE NumeroCheptel = @Numero AND DateCommande BETWEEN @Debut AND @Fin ORDER BY DateCommande, NumeroBoucle",
                New SqlParameter("@Numero", identifiantCheptel.Numero), New SqlParameter("@Debut", DateOnly.FromDateTime(periode.Debut)), New SqlParameter("@Fin", DateOnly.FromDateTime(periode.Fin)))
            With e.Document
                .FormFieldSetValue("Cheptel", cheptel.FormattedNumeroTiers)
                .FormFieldSetValue("NomEleveur", facture.Destinataire1)
                .FormFieldSetValue("Periode", $"{periode.Debut.ToShortDateString()} - {periode.Fin.ToShortDateString()}")
                .FormFieldSetValue("NbBouclesN10", nombreBouclesN10.ToNumberString(0))
                .FormFieldSetValue("NbBouclesR2Elec", nombreBouclesR2Elec.ToNumberString(0))
                ' Deletes from the last row down to row 3, so the index of each row still to
                ' delete does not shift. Rows 1 and 2 survive, and row 2 serves as the one data
                ' row. With two rows or fewer the loop does nothing.
                For i As Integer = .TableauNombreLignes("Tableau_Boucles") To 3 Step -1
                    .TableauSupprimeLigne("Tableau_Boucles", i)
                Next
                ' Row 2 is emptied so that an empty result leaves one blank row and none of the
                ' template's content.
                .TableauEffaceContenuLigne("Tableau_Boucles", 2)
                ' Adds Count - 1 rows under row 2, so there is one data row per tag. For example,
                ' 5 tags add 4 rows and fill rows 2 to 6; 0 or 1 tag adds none.
                If boucles.Rows.Count > 1 Then .TableauAjouterLignesDessous("Tableau_Boucles", 2, boucles.Rows.Count - 1)
                For i As Integer = 0 To boucles.Rows.Count - 1
                    ' Row 2 + i gets tag i: column 1 holds its number, column 2 its type and
                    ' column 3 its order date.
                    .TableauSetValeurCellule("Tableau_Boucles", 2 + i, 1, boucles.Rows(i).GetString("NumeroBoucle"))
                    .TableauSetValeurCellule("Tableau_Boucles", 2 + i, 2, boucles.Rows(i).GetString("TypeBoucle"))
                    .TableauSetValeurCellule("Tableau_Boucles", 2 + i, 3, boucles.Rows(i).GetDateOnly("DateCommande").ToShortDateString())
                Next
            End With
            Return True
        End Function

    End Class

End Namespace
