' Automatic processing: the date an originator last processed MDE documents on its own (abaMdeAutomatischeVerarbeitung),
' and the ERP document that was built from the MDE document of a type for a referenced ERP document (MDE protocol).
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBasicFunctions

        Private Shared Function Verarbeitung(man As Mandant, sql As String, verursacher As String) As Sagede.OfficeLine.Data.IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Verursacher", GetType(String), If(verursacher, ""))
            Return cmd
        End Function

        ''' <summary>The date set last for the originator; the empty date when none was set.</summary>
        Public Function GetDatumAutomatischeVerarbeitung(man As Mandant, verursacher As String) As Date
            Dim datum = Verarbeitung(man, "SELECT Datum FROM abaMdeAutomatischeVerarbeitung WHERE Mandant = @Mandant AND Verursacher = @Verursacher", verursacher).ExecuteScalar()
            Return If(datum Is Nothing OrElse IsDBNull(datum), Nothing, CDate(datum))
        End Function

        Public Sub SetDatumAutomatischeVerarbeitung(man As Mandant, verursacher As String, datum As Date)
            For Each anweisung In {"UPDATE abaMdeAutomatischeVerarbeitung SET Datum = @Datum WHERE Mandant = @Mandant AND Verursacher = @Verursacher",
                             "INSERT INTO abaMdeAutomatischeVerarbeitung (Mandant, Verursacher, Datum) VALUES (@Mandant, @Verursacher, @Datum)"}
                Dim cmd = Verarbeitung(man, anweisung, verursacher)
                cmd.AppendInParameter("Datum", GetType(Date), datum)
                If cmd.ExecuteNonQuery() > 0 Then Return
            Next
        End Sub

        ''' <summary>
        ''' The ERP document built last from an MDE document of the type that refers to the ERP document
        ''' referenzBelId (the document entry of the MDE protocol); 0 when none was built.
        ''' </summary>
        Public Shared Function glGetOLZielbelegID(man As Mandant, mdeBelegArt As String, referenzBelId As Integer, arg3 As Object) As Object
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT TOP 1 p.BelID FROM abaMdeProtokoll p JOIN abaMdeBelege b ON b.Mandant = p.Mandant AND b.MachineID = p.MdeMachineID AND b.SessionID = p.MdeSessionID AND b.MdeBelID = p.MdeBelID" &
                                                                             " WHERE b.Mandant = @Mandant AND b.MdeBelegKennzeichen = @Art AND b.ReferenzBelID = @Ref AND p.ProtokollTyp = @Typ ORDER BY p.ID DESC")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            cmd.AppendInParameter("Art", GetType(String), If(mdeBelegArt, ""))
            cmd.AppendInParameter("Ref", GetType(Long), CLng(referenzBelId))
            cmd.AppendInParameter("Typ", GetType(Short), CShort(MdeEnum.MDE_PROTOKOLL_TYPEN.MDE_PROTOKOLL_TYP_BELEG))
            Dim id = cmd.ExecuteScalar()
            Return If(id Is Nothing OrElse IsDBNull(id), 0, CInt(id))
        End Function

    End Class

End Namespace
