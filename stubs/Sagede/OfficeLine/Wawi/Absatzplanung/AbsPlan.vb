' Stand-in for the ERP host SDK's sales plan (Sagede.OfficeLine.Wawi.Absatzplanung.AbsPlan): a plan
' holding planned quantities per article and period, kept in KHKAbsPlan and KHKAbsPlanWerte.
Imports Sagede.OfficeLine.Engine

Namespace Sagede.OfficeLine.Wawi.Absatzplanung

    ''' <summary>One planned quantity of an article in a period (the period's first day).</summary>
    Public Class AbsPlanWert
        Public Property Artikelnummer As String
        Public Property Periode As Date
        Public Property Menge As Decimal
    End Class

    Public Class AbsPlan

        Private ReadOnly _mandant As Mandant

        Public Sub New(mandant As Mandant)
            _mandant = mandant
        End Sub

        Public Property PlanId As Integer
        Public Property Bezeichnung As String = ""
        Public Property Mengeart As OLSysIInterop90.AbfMengenEnum
        Public ReadOnly Property Werte As New List(Of AbsPlanWert)

        ''' <summary>Reads the plan and its values. False when the plan does not exist.</summary>
        Public Function Load(planId As Integer) As Boolean
            Dim con = _mandant.MainDevice.GenericConnection
            Dim cmd = con.CreateSqlStringCommand("SELECT Bezeichnung, Mengeart FROM KHKAbsPlan WHERE Mandant = @Mandant AND PlanID = @PlanID")
            cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
            cmd.AppendInParameter("PlanID", GetType(Integer), planId)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return False
                Bezeichnung = r.GetString("Bezeichnung")
                Mengeart = CType(r.GetInt16("Mengeart"), OLSysIInterop90.AbfMengenEnum)
            End Using
            Me.PlanId = planId
            Werte.Clear()
            cmd = con.CreateSqlStringCommand("SELECT Artikelnummer, Periode, Menge FROM KHKAbsPlanWerte WHERE Mandant = @Mandant AND PlanID = @PlanID ORDER BY Artikelnummer, Periode")
            cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
            cmd.AppendInParameter("PlanID", GetType(Integer), planId)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Werte.Add(New AbsPlanWert With {.Artikelnummer = r.GetString("Artikelnummer"), .Periode = r.GetDateTime("Periode"), .Menge = r.GetDecimal("Menge")})
                End While
            End Using
            Return True
        End Function

        ''' <summary>Writes the plan and replaces its stored values. A new plan (PlanId 0) gets the next number.</summary>
        Public Sub Save()
            Dim con = _mandant.MainDevice.GenericConnection
            If PlanId = 0 Then PlanId = _mandant.GetTan("KHKAbsPlan")
            Dim cmd = con.CreateSqlStringCommand("DELETE FROM KHKAbsPlan WHERE Mandant = @Mandant AND PlanID = @PlanID; DELETE FROM KHKAbsPlanWerte WHERE Mandant = @Mandant AND PlanID = @PlanID; " &
                                                 "INSERT INTO KHKAbsPlan (Mandant, PlanID, Bezeichnung, Mengeart) VALUES (@Mandant, @PlanID, @Bezeichnung, @Mengeart)")
            cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
            cmd.AppendInParameter("PlanID", GetType(Integer), PlanId)
            cmd.AppendInParameter("Bezeichnung", GetType(String), Bezeichnung)
            cmd.AppendInParameter("Mengeart", GetType(Short), CShort(Mengeart))
            cmd.ExecuteNonQuery()
            For Each w In Werte
                cmd = con.CreateSqlStringCommand("INSERT INTO KHKAbsPlanWerte (Mandant, PlanID, Artikelnummer, Periode, Menge) VALUES (@Mandant, @PlanID, @Artikelnummer, @Periode, @Menge)")
                cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
                cmd.AppendInParameter("PlanID", GetType(Integer), PlanId)
                cmd.AppendInParameter("Artikelnummer", GetType(String), w.Artikelnummer)
                cmd.AppendInParameter("Periode", GetType(Date), w.Periode)
                cmd.AppendInParameter("Menge", GetType(Decimal), w.Menge)
                cmd.ExecuteNonQuery()
            Next
        End Sub

    End Class

End Namespace
