' Engine of the MDE documents (belnetor.OfficeLine.Wawi.MDE): MdeFrachtzettelHelper, the freight note of a sales
' document as a print job of the pallets it moved.
Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeFrachtzettelHelper

        ''' <summary>
        ''' Mandant and BelID are ReadOnly, and in the shown code only the other constructor assigns
        ''' them. This constructor leaves them as Nothing and 0.
        ''' </summary>
        Public Sub New()
        End Sub

        Public Sub New(man As Sagede.OfficeLine.Engine.Mandant, belID As Integer)
            Me.Mandant = man
            Me.BelID = belID
        End Sub

        Public ReadOnly Property Mandant As Sagede.OfficeLine.Engine.Mandant
        Public ReadOnly Property BelID As Integer

        ''' <summary>
        ''' A print job of the pallet engine (abaPalettenDruck) with one request per pallet the sales document moved
        ''' (abaPalettenReferenzen); JobID is the job. Without such pallets no job is made and Errors tells it.
        ''' </summary>
        Public Sub PrepareFrachtzettel()
            ' Errors is replaced on every call, so messages from an earlier call are dropped.
            Errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo()
            ' DISTINCT collapses repeated references to the same pallet and year into one row.
            ' ORDER BY fixes the order in which the pallets get their SubIDs.
            Dim cmd = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT DISTINCT Versandeinheit, Belegjahr FROM abaPalettenReferenzen WHERE Mandant = @Mandant AND ReferenzTyp = @Typ AND ReferenzID = @BelID AND Erfassungsart = @Art ORDER BY Versandeinheit")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("Typ", GetType(Short), CShort(belnetor.OfficeLine.Integration.TrackingEventType.Senderbeleg))
            cmd.AppendInParameter("BelID", GetType(Integer), BelID)
            cmd.AppendInParameter("Art", GetType(Short), CShort(OLAbfITool90.AbfErfassungsart.olVerkauf))
            Dim paletten As New List(Of Tuple(Of String, Short))
            Using r = cmd.ExecuteReader()
                While r.Read()
                    paletten.Add(Tuple.Create(r.GetString("Versandeinheit"), r.GetInt16("Belegjahr")))
                End While
            End Using
            ' When no pallet is found, this exits before a job is requested, so JobID keeps
            ' whatever value it held before the call.
            If paletten.Count = 0 Then
                Errors.AppendError(70, "Beleg " & BelID & " hat keine Paletten für einen Frachtzettel")
                Return
            End If
            ' All inserted rows share this one job number.
            JobID = Mandant.GetTan("abaPalettenDruck")
            For i = 0 To paletten.Count - 1
                Dim ins = Mandant.MainDevice.GenericConnection.CreateSqlStringCommand("INSERT INTO abaPalettenDruck (Mandant, DruckJobID, SubID, Versandeinheit, Belegjahr, BelID, Erfassungsart) VALUES (@Mandant, @Job, @Sub, @Nve, @Jahr, @BelID, @Art)")
                ins.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                ins.AppendInParameter("Job", GetType(Integer), JobID)
                ' SubID counts from 1 in the order of the query. For example, three pallets get
                ' SubIDs 1, 2 and 3.
                ins.AppendInParameter("Sub", GetType(Integer), i + 1)
                ' Versandeinheit is read as text and stored as Long. CLng throws on text that is
                ' not numeric, which ends the loop.
                ins.AppendInParameter("Nve", GetType(Long), CLng(paletten(i).Item1))
                ins.AppendInParameter("Jahr", GetType(Short), paletten(i).Item2)
                ins.AppendInParameter("BelID", GetType(Integer), BelID)
                ins.AppendInParameter("Art", GetType(Short), CShort(OLAbfITool90.AbfErfassungsart.olVerkauf))
                ins.ExecuteNonQuery()
            Next
        End Sub
        ''' <summary>
        ''' Errors and JobID are the results callers read after PrepareFrachtzettel has run.
        ''' </summary>
        Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
        Public Property JobID As Integer

    End Class

End Namespace
