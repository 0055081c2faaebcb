' Stand-in for the ERP host SDK's document engine (Sagede.OfficeLine.Wawi.BelegEngine.Beleg and
' BelegPosition): a sales or purchase document with its lines, saved to and loaded from the host
' tables KHKVKBelege/KHKEKBelege and their *Positionen (stubs/Sagede/Sql/Tables).
Imports Sagede.OfficeLine.Engine
Imports Sagede.OfficeLine.Shared

Namespace Sagede.OfficeLine.Wawi.BelegEngine

    Public Class Beleg

        Public Sub New(mandant As Mandant, erfassungsart As OLAbfITool90.AbfErfassungsart)
            Me.Mandant = mandant
            Me.Erfassungsart = erfassungsart
            Belegdatum = Date.Today
            Belegjahr = CShort(Date.Today.Year)
        End Sub

        Public ReadOnly Property Mandant As Mandant
        Public ReadOnly Property Erfassungsart As OLAbfITool90.AbfErfassungsart
        ''' <summary>The document id (BelID); 0 until saved.</summary>
        Public Property Handle As Integer
        Public Property Kennzeichen As String = ""
        Public Property Belegjahr As Short
        Public Property Belegnummer As Integer
        Public Property Belegdatum As Date
        Public Property A0Empfaenger As String = ""
        Public ReadOnly Property Positionen As New List(Of BelegPosition)
        Public ReadOnly Property Errors As New ApplicationStateInfo

        Private ReadOnly Property Tabelle As String
            Get
                Return If(Erfassungsart = OLAbfITool90.AbfErfassungsart.olEinkauf, "KHKEKBelege", "KHKVKBelege")
            End Get
        End Property

        ''' <summary>Writes the document and its lines; a new document gets its id and number first.</summary>
        Public Function Save() As Boolean
            Dim con = Mandant.MainDevice.GenericConnection
            If Handle = 0 Then
                Handle = Mandant.GetTan(Tabelle)
                If Belegnummer = 0 Then Belegnummer = Mandant.GetTan(Tabelle & "." & Kennzeichen)
            End If
            Dim del = con.CreateSqlStringCommand("DELETE FROM " & Tabelle & " WHERE Mandant = @Mandant AND BelID = @BelID; DELETE FROM " & Tabelle & "Positionen WHERE Mandant = @Mandant AND BelID = @BelID")
            del.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            del.AppendInParameter("BelID", GetType(Integer), Handle)
            del.ExecuteNonQuery()
            Dim ins = con.CreateSqlStringCommand("INSERT INTO " & Tabelle & " (Mandant, BelID, Belegjahr, Belegkennzeichen, Belegnummer, Belegdatum, A0Empfaenger) VALUES (@Mandant, @BelID, @Belegjahr, @Kz, @Nr, @Datum, @Kto)")
            ins.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            ins.AppendInParameter("BelID", GetType(Integer), Handle)
            ins.AppendInParameter("Belegjahr", GetType(Short), Belegjahr)
            ins.AppendInParameter("Kz", GetType(String), Kennzeichen)
            ins.AppendInParameter("Nr", GetType(Integer), Belegnummer)
            ins.AppendInParameter("Datum", GetType(Date), Belegdatum)
            ins.AppendInParameter("Kto", GetType(String), A0Empfaenger)
            ins.ExecuteNonQuery()
            Dim nr As Integer = 0
            For Each p In Positionen
                nr += 1
                If p.Handle = 0 Then p.Handle = Mandant.GetTan(Tabelle & "Positionen")
                p.Position = nr
                Dim ip = con.CreateSqlStringCommand("INSERT INTO " & Tabelle & "Positionen (Mandant, BelPosID, BelID, Position, Artikelnummer, AuspraegungID, Menge, MengeBasis, Mengeneinheit) VALUES (@Mandant, @BelPosID, @BelID, @Pos, @Art, @Ausp, @Menge, @MengeBasis, @ME)")
                ip.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
                ip.AppendInParameter("BelPosID", GetType(Integer), p.Handle)
                ip.AppendInParameter("BelID", GetType(Integer), Handle)
                ip.AppendInParameter("Pos", GetType(Integer), nr)
                ip.AppendInParameter("Art", GetType(String), p.Artikelnummer)
                ip.AppendInParameter("Ausp", GetType(Integer), p.AuspraegungId)
                ip.AppendInParameter("Menge", GetType(Decimal), p.Menge)
                ip.AppendInParameter("MengeBasis", GetType(Decimal), p.MengeBasis)
                ip.AppendInParameter("ME", GetType(String), p.Mengeneinheit)
                ip.ExecuteNonQuery()
            Next
            Return True
        End Function

        ''' <summary>Reads the document with the id and its lines; False when there is none.</summary>
        Public Function Load(belId As Integer) As Boolean
            Dim con = Mandant.MainDevice.GenericConnection
            Dim cmd = con.CreateSqlStringCommand("SELECT * FROM " & Tabelle & " WHERE Mandant = @Mandant AND BelID = @BelID")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("BelID", GetType(Integer), belId)
            Using r = cmd.ExecuteReader()
                If Not r.Read() Then Return False
                Handle = belId
                Belegjahr = r.GetInt16("Belegjahr")
                Kennzeichen = r.GetString("Belegkennzeichen")
                Belegnummer = r.GetInt32("Belegnummer")
                Belegdatum = r.GetDateTime("Belegdatum")
                A0Empfaenger = r.GetString("A0Empfaenger")
            End Using
            Positionen.Clear()
            cmd = con.CreateSqlStringCommand("SELECT * FROM " & Tabelle & "Positionen WHERE Mandant = @Mandant AND BelID = @BelID ORDER BY Position")
            cmd.AppendInParameter("Mandant", GetType(Short), Mandant.Id)
            cmd.AppendInParameter("BelID", GetType(Integer), belId)
            Using r = cmd.ExecuteReader()
                While r.Read()
                    Dim p As New BelegPosition(Me)
                    p.Handle = r.GetInt32("BelPosID")
                    p.Position = r.GetInt32("Position")
                    p.Artikelnummer = r.GetString("Artikelnummer")
                    p.AuspraegungId = r.GetInt32("AuspraegungID")
                    p.Menge = r.GetDecimal("Menge")
                    p.MengeBasis = r.GetDecimal("MengeBasis")
                    p.Mengeneinheit = r.GetString("Mengeneinheit")
                    Positionen.Add(p)
                End While
            End Using
            Return True
        End Function

    End Class

    Public Class BelegPosition

        Public Sub New(parent As Beleg)
            Me.Parent = parent
        End Sub

        Public ReadOnly Property Parent As Beleg
        ''' <summary>The line id (BelPosID); 0 until saved.</summary>
        Public Property Handle As Integer
        Public Property Position As Integer
        Public Property Artikelnummer As String = ""
        Public Property AuspraegungId As Integer
        Public Property Menge As Decimal
        Public Property MengeBasis As Decimal
        Public Property Mengeneinheit As String = ""

        Public ReadOnly Property Erfassungsart As OLAbfITool90.AbfErfassungsart
            Get
                Return Parent.Erfassungsart
            End Get
        End Property

    End Class

End Namespace
