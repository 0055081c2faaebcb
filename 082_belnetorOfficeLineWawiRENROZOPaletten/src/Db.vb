' Own package belnetor.OfficeLine.Wawi.RENROZO.Paletten: SQL commands on the company's connection;
' @Mandant is the company, @p0, @p1, ... the values in order.
Imports Sagede.OfficeLine.Data
Imports Sagede.OfficeLine.Engine

Namespace belnetor.OfficeLine.Wawi.RENROZO.Paletten

    Public Module Db

        Public Function Cmd(mandant As Mandant, sql As String, ParamArray werte() As Object) As IGenericCommand
            Dim c = mandant.MainDevice.GenericConnection.CreateSqlStringCommand(sql)
            c.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            For i = 0 To werte.Length - 1
                c.AppendInParameter("p" & i, If(werte(i) Is Nothing, GetType(String), werte(i).GetType()), werte(i))
            Next
            Return c
        End Function

        Public Function Ausfuehren(mandant As Mandant, sql As String, ParamArray werte() As Object) As Integer
            Return Cmd(mandant, sql, werte).ExecuteNonQuery()
        End Function

        Public Function Wert(mandant As Mandant, sql As String, ParamArray werte() As Object) As Object
            Dim v = Cmd(mandant, sql, werte).ExecuteScalar()
            Return If(TypeOf v Is DBNull, Nothing, v)
        End Function

        ''' <summary>An NVE read from a number column: an 18-digit NVE gets back its leading zero; "" for none.</summary>
        Public Function Nve(wert As Object) As String
            Dim s = Sagede.Core.Tools.ConversionHelper.ToString(wert)
            Return If(s = "0", "", If(s.Length = BasicFunctions.NveLaenge - 1, "0" & s, s))
        End Function

        Public Function Flag(b As Boolean) As Short
            Return If(b, -1S, 0S)
        End Function

    End Module

End Namespace
