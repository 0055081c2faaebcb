' Stand-in for the ERP host SDK's address master record (Sagede.OfficeLine.Wawi.Stammdaten.Adresse):
' an address kept in KHKAdressen and, with an account number, its customer or supplier account in
' KHKKontokorrent.
Imports Sagede.OfficeLine.Engine

Namespace Sagede.OfficeLine.Wawi.Stammdaten

    Public Class Adresse

        Private ReadOnly _mandant As Mandant

        Public Sub New(mandant As Mandant)
            _mandant = mandant
        End Sub

        ''' <summary>The address number, given by Save.</summary>
        Public Property Adresse As Integer
        Public Property Matchcode As String = ""
        Public Property Name1 As String = ""
        Public Property Name2 As String = ""
        Public Property Strasse As String = ""
        Public Property PLZ As String = ""
        Public Property PostfachPLZ As String = ""
        Public Property Ort As String = ""
        Public Property EMail As String = ""
        ''' <summary>Account number; empty for an address without account.</summary>
        Public Property Kto As String = ""
        ''' <summary>"D" customer, "K" supplier.</summary>
        Public Property KtoArt As String = ""

        Public Shared Function KontoExistiert(mandant As Mandant, kto As String) As Boolean
            Dim cmd = mandant.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT COUNT(*) FROM KHKKontokorrent WHERE Mandant = @Mandant AND Kto = @Kto")
            cmd.AppendInParameter("Mandant", GetType(Short), mandant.Id)
            cmd.AppendInParameter("Kto", GetType(String), kto)
            Return CInt(cmd.ExecuteScalar()) > 0
        End Function

        ''' <summary>Inserts the address under the next address number, and its account when Kto is set.</summary>
        Public Sub Save()
            Adresse = _mandant.GetTan("KHKAdressen")
            Dim con = _mandant.MainDevice.GenericConnection
            Dim cmd = con.CreateSqlStringCommand("INSERT INTO KHKAdressen (Mandant, Adresse, Matchcode, Name1, Name2, Strasse, PLZ, PostfachPLZ, Ort, EMail) " &
                                                 "VALUES (@Mandant, @Adresse, @Matchcode, @Name1, @Name2, @Strasse, @PLZ, @PostfachPLZ, @Ort, @EMail)")
            cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
            cmd.AppendInParameter("Adresse", GetType(Integer), Adresse)
            cmd.AppendInParameter("Matchcode", GetType(String), Matchcode)
            cmd.AppendInParameter("Name1", GetType(String), Name1)
            cmd.AppendInParameter("Name2", GetType(String), Name2)
            cmd.AppendInParameter("Strasse", GetType(String), Strasse)
            cmd.AppendInParameter("PLZ", GetType(String), PLZ)
            cmd.AppendInParameter("PostfachPLZ", GetType(String), PostfachPLZ)
            cmd.AppendInParameter("Ort", GetType(String), Ort)
            cmd.AppendInParameter("EMail", GetType(String), EMail)
            cmd.ExecuteNonQuery()
            If Kto <> "" Then
                cmd = con.CreateSqlStringCommand("INSERT INTO KHKKontokorrent (Mandant, Kto, Adresse, KtoArt) VALUES (@Mandant, @Kto, @Adresse, @KtoArt)")
                cmd.AppendInParameter("Mandant", GetType(Short), _mandant.Id)
                cmd.AppendInParameter("Kto", GetType(String), Kto)
                cmd.AppendInParameter("Adresse", GetType(Integer), Adresse)
                cmd.AppendInParameter("KtoArt", GetType(String), KtoArt)
                cmd.ExecuteNonQuery()
            End If
        End Sub

    End Class

End Namespace
