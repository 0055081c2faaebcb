Namespace belnetor.OfficeLine.Integration

    Partial Public Class BasicFunctions

        ''' <summary>True when the table holds a column of that name (company database).</summary>
        Public Shared Function FieldExist(mandant As Sagede.OfficeLine.Engine.Mandant, fieldName As String, tableName As String) As Boolean
            ' Counts matching rows in INFORMATION_SCHEMA.COLUMNS for the table and column names,
            ' which are bound as parameters. Any count above 0 gives True, so a table name present
            ' in two schemas still gives True.
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT COUNT(*) FROM INFORMATION_SCHEMA.COLUMNS WHERE TABLE_NAME = @t AND COLUMN_NAME = @f")
            cmd.AppendInParameter("t", GetType(String), tableName)
            cmd.AppendInParameter("f", GetType(String), fieldName)
            Return CInt(cmd.ExecuteScalar()) > 0
        End Function

        ''' <summary>
        ''' The next own running number for a key (table abaTan): raised by the increment, the new value
        ''' is returned.
        ''' </summary>
        Public Shared Function GetBelnetorTan(mandant As Sagede.OfficeLine.Engine.Mandant, key As String, Optional increment As Short = 1) As Integer
            Dim conn = mandant.MainDevice.GenericConnection
            ' Raises the stored number by increment for this company and key. When no row matches,
            ' ExecuteNonQuery returns 0 and the row is created below.
            Dim upd = conn.CreateSqlStringCommand("UPDATE abaTan SET Tan = Tan + @i WHERE Mandant = @m AND Schluessel = @k")
            upd.AppendInParameter("i", GetType(Integer), CInt(increment))
            upd.AppendInParameter("m", GetType(Short), mandant.Id)
            upd.AppendInParameter("k", GetType(String), key)
            If upd.ExecuteNonQuery() = 0 Then
                ' The new row starts at increment itself, so the first call for a key with the
                ' default increment returns 1.
                Dim ins = conn.CreateSqlStringCommand("INSERT INTO abaTan (Mandant, Schluessel, Tan) VALUES (@m, @k, @i)")
                ins.AppendInParameter("m", GetType(Short), mandant.Id)
                ins.AppendInParameter("k", GetType(String), key)
                ins.AppendInParameter("i", GetType(Integer), CInt(increment))
                ins.ExecuteNonQuery()
            End If
            ' Reads the value back after the update or insert. For example, Tan 41 with increment
            ' 1 becomes 42, which is returned.
            Dim sel = conn.CreateSqlStringCommand("SELECT Tan FROM abaTan WHERE Mandant = @m AND Schluessel = @k")
            sel.AppendInParameter("m", GetType(Short), mandant.Id)
            sel.AppendInParameter("k", GetType(String), key)
            Return CInt(sel.ExecuteScalar())
        End Function

    End Class

End Namespace
