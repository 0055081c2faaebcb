' MDE document types: one row of abaMDEBelegarten read into an MdeBelegart. Each column sets the property
' of the same name; smallint flags hold -1/0 for true/false.
Imports System.Data.SqlClient

Namespace belnetor.OfficeLine.Wawi.MDE

    Partial Public Class MdeBelegarten

        ''' <summary>Columns whose property has another name.</summary>
        Private Shared ReadOnly Umbenannt As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase) From {
            {"PruefPalInBest", "MdePruefModePalInBest"}, {"MitTransporteinheit", "bMitTransporteinheit"}, {"MultiBelegModus", "IstMultibeleg"}}

        ''' <summary>
        ''' Reads the first row whose Kennzeichen matches and copies each column onto the
        ''' MdeBelegart property of the same name, or of the name Umbenannt gives. Answers Nothing
        ''' when no row matches.
        ''' </summary>
        Public Shared Function Laden(man As Sagede.OfficeLine.Engine.Mandant, belegkennzeichen As String) As MdeBelegart
            Dim con = man.MainDevice.GenericConnection
            ' Runs on the Mandant's open connection and inside its current transaction, so rows
            ' that transaction wrote but has not committed are visible here.
            Using cmd As New SqlCommand("SELECT * FROM abaMDEBelegarten WHERE Kennzeichen = @Kz", con.Connection, con.Transaction)
                ' A Nothing Kennzeichen is sent as an empty string, not as a database NULL.
                cmd.Parameters.AddWithValue("@Kz", If(belegkennzeichen, ""))
                Using r = cmd.ExecuteReader()
                    If Not r.Read() Then Return Nothing
                    Dim art As New MdeBelegart()
                    For i = 0 To r.FieldCount - 1
                        Dim name = r.GetName(i)
                        If Umbenannt.ContainsKey(name) Then name = Umbenannt(name)
                        ' The lookup ignores case. Columns without a public property, and NULL
                        ' cells, are skipped, so the property keeps what a new MdeBelegart holds.
                        Dim prop = GetType(MdeBelegart).GetProperty(name, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
                        If prop Is Nothing OrElse r.IsDBNull(i) Then Continue For
                        Dim wert = r.GetValue(i)
                        If prop.PropertyType Is GetType(Boolean) Then
                            ' Any nonzero flag, such as -1, becomes True; only 0 becomes False.
                            wert = CInt(wert) <> 0
                        ElseIf prop.PropertyType.IsEnum Then
                            ' The number becomes that enum's value even when no named member
                            ' carries it.
                            wert = [Enum].ToObject(prop.PropertyType, CInt(wert))
                        ElseIf prop.PropertyType IsNot GetType(Object) Then
                            ' Other types are converted; a property typed Object takes the raw
                            ' column value.
                            wert = Convert.ChangeType(wert, prop.PropertyType)
                        End If
                        prop.SetValue(art, wert)
                    Next
                    Return art
                End Using
            End Using
        End Function

    End Class

End Namespace
