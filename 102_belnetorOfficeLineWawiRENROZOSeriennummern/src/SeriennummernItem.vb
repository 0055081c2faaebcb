' The serial number item of the serial-number engine: the extension's item, read from and written to abaSeriennummern.
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Seriennummern

    ''' <summary>
    ''' Adds reading from and inserting into abaSeriennummern to the extension's item, whose values
    ''' and Dirty flag it inherits.
    ''' </summary>
    Public Class SeriennummernItem
        Inherits belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem

        Public Sub New()
        End Sub

        ''' <summary>A working copy of the extension's item (clean; CopyTo hands changes back).</summary>
        Public Sub New(baseItem As belnetor.OfficeLine.Erweiterungen.Seriennummern.SeriennummernItem)
            ' CopyTo with these flags copies every value that was set and leaves this copy Dirty,
            ' so the next line marks it clean.
            baseItem.CopyTo(Me, False, False)
            Dirty = False
        End Sub

        Friend Shared Function Lesen(man As Mandant, sqlWhere As String, ParamArray values() As Object) As List(Of SeriennummernItem)
            Dim liste As New List(Of SeriennummernItem)
            ' The Mandant filter comes first. sqlWhere is appended last, so it may end in ORDER
            ' BY. values are name/value pairs for SqlSn.Command.
            Using r = SqlSn.Command(man, "SELECT * FROM abaSeriennummern WHERE Mandant = @Mandant AND " & sqlWhere, values).ExecuteReader()
                While r.Read()
                    ' The initializer goes through the setters, which mark the item Dirty. Only
                    ' these columns are loaded.
                    Dim item As New SeriennummernItem With {.Artikelnummer = r.GetString("Artikelnummer"), .AuspraegungID = r.GetInt32("AuspraegungID"), .Seriennummer = r.GetString("Seriennummer"),
                        .FaBelID = r.GetInt32("FaBelID"), .Maschinennummer = r.GetString("Maschinennummer"), .SchichtID = r.GetInt32("SchichtID"), .FreigabeStatus = r.GetInt16("FreigabeStatus"),
                        .Aktiv = r.GetInt16("Aktiv") <> 0, .Erstelldatum = r.GetDateTime("Erstelldatum")}
                    ' A row just read counts as unchanged.
                    item.Dirty = False
                    liste.Add(item)
                End While
            End Using
            Return liste
        End Function

        Friend Sub Einfuegen(man As Mandant)
            ' Aktiv is stored as -1 or 0. A new item defaults to active, so it is stored as -1.
            SqlSn.Command(man, "INSERT INTO abaSeriennummern (Mandant, Artikelnummer, AuspraegungID, Seriennummer, FaBelID, Maschinennummer, SchichtID, FreigabeStatus, Aktiv, Erstelldatum) VALUES (@Mandant, @Art, @Ausp, @SN, @Fa, @Masch, @Schicht, @Status, @Aktiv, @Datum)",
                        "Art", Artikelnummer, "Ausp", AuspraegungID, "SN", Seriennummer, "Fa", FaBelID, "Masch", Maschinennummer, "Schicht", SchichtID, "Status", FreigabeStatus, "Aktiv", CShort(If(Aktiv, -1, 0)), "Datum", Erstelldatum).ExecuteNonQuery()
        End Sub

    End Class

    Friend Module SqlSn

        ''' <summary>
        ''' Mandant is always bound first. values must alternate name and value; each parameter's
        ''' type comes from its value's runtime type, or String when the value is Nothing.
        ''' </summary>
        Friend Function Command(man As Mandant, text As String, ParamArray values() As Object) As Sagede.OfficeLine.Data.IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(text)
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            For i = 0 To values.Length - 1 Step 2
                cmd.AppendInParameter(CStr(values(i)), If(values(i + 1) Is Nothing, GetType(String), values(i + 1).GetType()), values(i + 1))
            Next
            Return cmd
        End Function

    End Module

End Namespace
