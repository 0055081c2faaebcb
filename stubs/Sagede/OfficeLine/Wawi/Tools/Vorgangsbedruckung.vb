' Stand-in for the ERP host SDK's print processes of documents (the Vorgangsbedruckung of the global
' merchandise settings): one row of HostDruckprozesse (stubs/Sagede/Sql/Tables) per process, with its
' print type and the document kind (Erfassungsart 0 sales / 1 purchase, Kennzeichen) it prints.
Imports Sagede.OfficeLine.Engine

Namespace Sagede.OfficeLine.Wawi.Tools

    Public NotInheritable Class Vorgangsbedruckung

        ''' <summary>The print process set for documents of the kind; 0 when none is.</summary>
        Public Shared Function DruckprozessID(mandant As Mandant, erfassungsart As OLAbfITool90.AbfErfassungsart, belegkennzeichen As String) As Integer
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT DruckprozessID FROM HostDruckprozesse WHERE Mandant = @Mandant AND Erfassungsart = @Art AND Belegkennzeichen = @Kz")
            cmd.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            cmd.AppendInParameter("Art", GetType(Short), CShort(erfassungsart))
            cmd.AppendInParameter("Kz", GetType(String), If(belegkennzeichen, ""))
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(cmd.ExecuteScalar())
        End Function

        ''' <summary>True when a print process with the id and print type is defined.</summary>
        Public Shared Function Existiert(mandant As Mandant, druckprozessID As Integer, drucktyp As Short) As Boolean
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT COUNT(*) FROM HostDruckprozesse WHERE Mandant = @Mandant AND DruckprozessID = @ID AND Drucktyp = @Typ")
            cmd.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            cmd.AppendInParameter("ID", GetType(Integer), druckprozessID)
            cmd.AppendInParameter("Typ", GetType(Short), drucktyp)
            Return Sagede.Core.Tools.ConversionHelper.ToInt32(cmd.ExecuteScalar()) > 0
        End Function

    End Class

End Namespace
