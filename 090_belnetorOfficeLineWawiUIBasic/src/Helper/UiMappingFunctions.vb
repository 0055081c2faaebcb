Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Helper

    ''' <summary>
    ''' The column rules of a program's import: its mapping table holds per field whether it is
    ''' mandatory, whether it is shown, and the alternative fields that may stand in for it
    ''' (separated by ";").
    ''' </summary>
    Public NotInheritable Class UiMappingFunctions

        Public Shared Function GetUiMappingTableName(programmId As SecurityApp) As String
            Select Case programmId
                Case SecurityApp.UiAbsatz : Return "abaUIMappingAbsatz"
                Case Else : Return "abaUIMappingAdressen"
            End Select
        End Function

        Public Shared Function IstImportSpaltePflichtfeld(man As Mandant, field As String, programmId As SecurityApp) As Boolean
            Return CBool(If(Lookup(man, field, programmId, "Pflichtfeld"), False))
        End Function

        Public Shared Function IstImportSpalteSichtbar(man As Mandant, field As String, programmId As SecurityApp) As Boolean
            Return CBool(If(Lookup(man, field, programmId, "Sichtbar"), False))
        End Function

        Public Shared Function GetAlternativFelder(man As Mandant, field As String, programmId As SecurityApp) As String
            Return CStr(If(Lookup(man, field, programmId, "AlternativFelder"), ""))
        End Function

        ''' <summary>The alternative fields as "program:mapping table:field", separated by ";".</summary>
        Public Shared Function GetAlternativFeldVerweise(man As Mandant, field As String, programmId As SecurityApp) As String
            Dim felder = GetAlternativFelder(man, field, programmId).Split({";"c}, StringSplitOptions.RemoveEmptyEntries)
            Return String.Join(";", felder.Select(Function(f) CInt(programmId) & ":" & GetUiMappingTableName(programmId) & ":" & f.Trim()))
        End Function

        Private Shared Function Lookup(man As Mandant, field As String, programmId As SecurityApp, column As String) As Object
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT " & column & " FROM " & GetUiMappingTableName(programmId) & " WHERE Feld = @Feld")
            cmd.AppendInParameter("Feld", GetType(String), field)
            Dim value = cmd.ExecuteScalar()
            Return If(TypeOf value Is DBNull, Nothing, value)
        End Function

    End Class

End Namespace
