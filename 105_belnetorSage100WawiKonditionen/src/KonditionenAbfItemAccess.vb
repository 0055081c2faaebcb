Imports Sagede.OfficeLine.Wawi.BelegEngine
Imports belnetor.Sage100.Wawi.Konditionen.Entities

Namespace belnetor.Sage100.Wawi.Konditionen

    ''' <summary>The conditions of a document line, kept with the line for the group quantity they were found for.</summary>
    Public Class KonditionenAbfItemAccess

        Private Const Schluessel As String = "belnetor.Konditionen"

        ''' <summary>
        ''' The line's conditions from abaKonditionen: for the document's account or all, the line's article or all,
        ''' per level and name the one of the highest MengeAb the group's quantity reaches. Nothing when none applies.
        ''' </summary>
        Public Shared Function Create(position As BelegPosition) As KonditionenAbfItem
            Dim menge = KonditionenManager.GruppenMenge(position)
            If position.ParameterBag.ObjectValues.Contains(Schluessel) Then
                Dim gehalten = DirectCast(position.ParameterBag.ObjectValues(Schluessel), KonditionenAbfItem)
                If gehalten.GruppenMenge = menge Then Return gehalten
            End If
            Dim man = position.Parent.Mandant
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(
                "SELECT Konto, Ebene, Bezeichnung, Prozentsatz, MengeAb FROM abaKonditionen WHERE Mandant = @Mandant" &
                " AND (Konto = @Konto OR Konto IS NULL) AND (Artikelnummer = @Artikelnummer OR Artikelnummer IS NULL) AND MengeAb <= @Menge ORDER BY Ebene, KonditionID")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Konto", GetType(String), position.Parent.A0Konto)
            cmd.AppendInParameter("Artikelnummer", GetType(String), position.Artikelnummer)
            cmd.AppendInParameter("Menge", GetType(Decimal), menge)
            Dim zeilen As New List(Of Tuple(Of Boolean, Decimal, KonditionAbfItem))
            Using r = cmd.ExecuteReader()
                While r.Read()
                    zeilen.Add(Tuple.Create(Not r.IsDBNull("Konto"), r.GetDecimal("MengeAb"),
                                            New KonditionAbfItem With {.Ebene = r.GetInt16("Ebene"), .Bezeichnung = r.GetString("Bezeichnung"), .Prozentsatz = r.GetDecimal("Prozentsatz")}))
                End While
            End Using
            If zeilen.Count = 0 Then Return Nothing
            Dim item As New KonditionenAbfItem(position) With {.GruppenMenge = menge}
            For Each g In zeilen.GroupBy(Function(z) z.Item3.Ebene & "|" & z.Item3.Bezeichnung.ToUpperInvariant())
                item.Add(g.OrderBy(Function(z) z.Item2).ThenBy(Function(z) z.Item1).Last().Item3)
            Next
            position.ParameterBag.ObjectValues(Schluessel) = item
            Return item
        End Function

    End Class

End Namespace
