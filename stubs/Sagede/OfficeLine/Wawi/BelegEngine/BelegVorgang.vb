' Stand-in for the ERP host SDK's document processes and document term helpers
' (Sagede.OfficeLine.Wawi.BelegEngine.BelegVorgang, BelegManager). Processes are the rows of
' KHKVKVorgaenge/KHKEKVorgaenge (stubs/Sagede/Sql/Tables).
Imports Sagede.OfficeLine.Engine

Namespace Sagede.OfficeLine.Wawi.BelegEngine

    Public NotInheritable Class BelegVorgang

        ''' <summary>Marks the process fulfilled (GGErfuellt = -1) or open (0).</summary>
        Public Shared Sub SetErfuellt(mandant As Mandant, erfassungsart As OLAbfITool90.AbfErfassungsart, vorgangsHandle As Integer, erfuellt As Boolean)
            Dim tabelle = If(erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf, "KHKEKVorgaenge", "KHKVKVorgaenge")
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand("UPDATE " & tabelle & " SET GGErfuellt = @Erfuellt WHERE Mandant = @Mandant AND VorID = @VorID")
            cmd.AppendInParameter("Erfuellt", GetType(Short), If(erfuellt, -1, 0))
            cmd.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            cmd.AppendInParameter("VorID", GetType(Integer), vorgangsHandle)
            cmd.ExecuteNonQuery()
        End Sub

    End Class

    ''' <summary>
    ''' Fills a document's payment terms, surcharges and tiered discounts from a saved document. The
    ''' stand-in saves none of these (Beleg.Save writes head and lines only), so nothing is added.
    ''' </summary>
    Public NotInheritable Class BelegManager

        Public Shared Sub FillZkdCollection(mandant As Mandant, erfassungsart As OLAbfITool90.AbfErfassungsart, belId As Integer, leeren As Boolean, vorgabe As Integer, zkds As List(Of BelegZahlungskondition))
            If leeren Then zkds.Clear()
        End Sub

        Public Shared Sub FillZuschlagsCollection(mandant As Mandant, beleg As Beleg, belId As Integer, leeren As Boolean, vorgabe As Integer, zuschlaege As List(Of BelegZuschlag))
            If leeren Then zuschlaege.Clear()
        End Sub

        Public Shared Sub FillStaffelrabattCollection(mandant As Mandant, beleg As Beleg, belId As Integer, leeren As Boolean, vorgabe As Integer, rabatte As List(Of BelegStaffelrabatt))
            If leeren Then rabatte.Clear()
        End Sub

    End Class

End Namespace
