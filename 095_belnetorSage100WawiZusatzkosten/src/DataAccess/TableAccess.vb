Imports System.Reflection
Imports Sagede.OfficeLine.Engine
Imports belnetor.Sage100.Wawi.Zusatzkosten.Entities

Namespace belnetor.Sage100.Wawi.Zusatzkosten.DataAccess

    ''' <summary>
    ''' Reads and writes entities whose columns carry the names of their plain properties (text, numbers,
    ''' dates, flags, enums); the company column is Mandant.
    ''' </summary>
    Friend Module TableAccess

        ''' <summary>
        ''' Only these exact types and enums become columns; Long, Double or Nullable properties are
        ''' ignored by Columns.
        ''' </summary>
        Private ReadOnly _simpleTypes As Type() = {GetType(String), GetType(Integer), GetType(Short), GetType(Decimal), GetType(Boolean), GetType(Date)}

        ''' <summary>
        ''' Picks public writable instance properties that take no index and are not Dirty, with a
        ''' plain type or an enum; Insert uses the list in the same order for both column names and
        ''' parameters, and StammdatenItem's Mandant and Id are included.
        ''' </summary>
        Friend Function Columns(t As Type) As List(Of PropertyInfo)
            Return t.GetProperties(BindingFlags.Public Or BindingFlags.Instance).Where(
                Function(p) p.CanWrite AndAlso p.GetSetMethod() IsNot Nothing AndAlso p.GetIndexParameters().Length = 0 AndAlso p.Name <> "Dirty" AndAlso
                    (_simpleTypes.Contains(p.PropertyType) OrElse p.PropertyType.IsEnum)).ToList()
        End Function

        ''' <summary>Runs the SQL with the values as parameters @p0, @p1, …</summary>
        Friend Function Command(man As Mandant, sql As String, ParamArray values As Object()) As Sagede.OfficeLine.Data.IGenericCommand
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            For i As Integer = 0 To values.Length - 1
                Dim v = values(i)
                ' Enums are sent as Int32 values, matching how Read turns an integer column back
                ' into an enum.
                If v IsNot Nothing AndAlso v.GetType().IsEnum Then v = Convert.ToInt32(v)
                ' A Nothing value is passed as DBNull with String as its declared type, because
                ' Nothing has no type of its own.
                cmd.AppendInParameter("p" & i, If(v Is Nothing, GetType(String), v.GetType()), If(v, DBNull.Value))
            Next
            Return cmd
        End Function

        Friend Function Execute(man As Mandant, sql As String, ParamArray values As Object()) As Integer
            Return Command(man, sql, values).ExecuteNonQuery()
        End Function

        ''' <summary>The rows of the table that fit the condition (which may use @p0, @p1, … for the values), as entities.</summary>
        Friend Function Read(Of T As New)(man As Mandant, table As String, condition As String, ParamArray values As Object()) As List(Of T)
            Dim result As New List(Of T)
            Dim props = Columns(GetType(T))
            ' Every property from Columns is read by name, so the table must have a column for
            ' each of them or reading fails.
            Using r = Command(man, "SELECT * FROM " & table & " WHERE " & condition, values).ExecuteReader()
                While r.Read()
                    Dim item As New T()
                    For Each p In props
                        Dim v = r(p.Name)
                        ' A NULL column leaves the property at the value New T() gave it.
                        If v Is Nothing OrElse TypeOf v Is DBNull Then Continue For
                        If p.PropertyType.IsEnum Then
                            p.SetValue(item, [Enum].ToObject(p.PropertyType, Convert.ToInt32(v)))
                        Else
                            ' ChangeType converts between numeric types, e.g. a column that comes
                            ' back as Int16 into an Integer property.
                            p.SetValue(item, Convert.ChangeType(v, p.PropertyType))
                        End If
                    Next
                    Dim stamm = TryCast(item, StammdatenItem)
                    ' A freshly read master-data record starts as unchanged.
                    If stamm IsNot Nothing Then stamm.Dirty = False
                    result.Add(item)
                End While
            End Using
            Return result
        End Function

        Friend Sub Insert(man As Mandant, table As String, item As Object)
            Dim props = Columns(item.GetType())
            ' For properties Mandant, Id and Name this builds "INSERT INTO t (Mandant, Id, Name)
            ' VALUES (@p0, @p1, @p2)", and the values are passed in the same order.
            Dim sql = "INSERT INTO " & table & " (" & String.Join(", ", props.Select(Function(p) p.Name)) & ") VALUES (" &
                String.Join(", ", props.Select(Function(p, i) "@p" & i)) & ")"
            Execute(man, sql, props.Select(Function(p) p.GetValue(item)).ToArray())
        End Sub

        ''' <summary>Master data by id: one row or Nothing.</summary>
        Friend Function GetItem(Of T As {StammdatenItem, New})(man As Mandant, table As String, id As Integer) As T
            ' Filters by both the company and the id, so the same id in another company is never
            ' returned.
            Return Read(Of T)(man, table, "Mandant = @p0 AND Id = @p1", man.Id, id).FirstOrDefault()
        End Function

        ''' <summary>Writes a master-data record; a new one (Id 0) gets the next id of the table first.</summary>
        Friend Sub SaveItem(man As Mandant, table As String, item As StammdatenItem)
            item.Mandant = man.Id
            ' The id is fixed before the delete so that the delete and the insert use the same
            ' key.
            If item.Id = 0 Then item.SetId(man.GetTan(table))
            ' A save is a delete followed by an insert, so every column is rewritten, and a new
            ' record's delete simply finds no row.
            DeleteItem(man, table, item.Id)
            Insert(man, table, item)
            item.Dirty = False
        End Sub

        Friend Sub DeleteItem(man As Mandant, table As String, id As Integer)
            Execute(man, "DELETE FROM " & table & " WHERE Mandant = @p0 AND Id = @p1", man.Id, id)
        End Sub

    End Module

End Namespace
