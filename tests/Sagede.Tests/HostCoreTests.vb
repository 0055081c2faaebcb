Imports Sagede.OfficeLine.Engine
Imports Sagede.Shared.Tools

''' <summary>
''' The host's part as a COM add-in meets it: a signed-in company handed over as the COM Mandant,
''' unwrapped, and its database queried through the main device.
''' </summary>
<Collection("SQL Server stand-in")>
Public Class HostCoreTests

    Private ReadOnly _fixture As SqlServerFixture

    Public Sub New(fixture As SqlServerFixture)
        _fixture = fixture
    End Sub

    <Fact>
    Public Sub AddInQueriesTheCompanyDatabaseThroughTheUnwrappedMandant()
        ' Both companies have a row in Artikel, so getting only 'B-1' shows the query is filtered
        ' by the Id of the unwrapped company (2) and does not simply return the first row.
        Dim database = _fixture.CreateDatabase(
            "CREATE TABLE Artikel (Mandant smallint NOT NULL, Artikelnummer varchar(30) NOT NULL)",
            "INSERT INTO Artikel (Mandant, Artikelnummer) VALUES (1, 'A-1')",
            "INSERT INTO Artikel (Mandant, Artikelnummer) VALUES (2, 'B-1')")
        Using session = ApplicationEngine.CreateSession(database, ApplicationToken.Abf, Nothing, New NamePasswordCredential("Sage", ""), SessionBehavior.CheckDatabaseIntegrity)
            ' The engine company is wrapped in the COM type that the host hands to add-ins, so the
            ' rest of the test starts from what an add-in would receive.
            Dim comMandant As OLSysIInterop90.Mandant = New Sagede.OfficeLine.Interop90.Mandant(session.CreateMandant(2))

            ' GetRealObject goes from the COM wrapper back to the engine Mandant; its Id is bound
            ' as a Short below to match the smallint column.
            Dim man = CType(comMandant, Sagede.OfficeLine.Interop90.Mandant).GetRealObject
            Dim cmd = man.MainDevice.GenericConnection.CreateSqlStringCommand("SELECT Artikelnummer FROM Artikel WHERE Mandant = @Mandant")
            cmd.AppendInParameter("Mandant", GetType(Short), man.Id)
            Using reader = cmd.ExecuteReader()
                Assert.True(reader.Read())
                Assert.Equal("B-1", reader.GetString("Artikelnummer"))
                ' A second Read must fail: the row for company 1 must not leak through.
                Assert.False(reader.Read())
            End Using
            ' The user name from the credential is still reachable after the wrap and unwrap.
            Assert.Equal("Sage", man.Benutzer.Name)
            man.Dispose()
        End Using
    End Sub

    <Fact>
    Public Sub HostWalksACollectionWrapperOfAnAddIn()
        Dim list As zalbeDex.EDI_ZA200Col = New belnetor.OfficeLine.Wawi.Edifact.ZA.Interop.EDI_ZA200Col()
        For Each number In {"R-1", "R-2"}
            Dim record As zalbeDex.EDI_ZA200 = New belnetor.OfficeLine.Wawi.Edifact.ZA.Interop.EDI_ZA200()
            record.ZA_DOKNR = number
            list.Add(record)
        Next

        Dim seen As New List(Of String)
        ' The cast to the non-generic IEnumerable makes For Each use the wrapper's own enumerator,
        ' as a host walking the collection would, and the order is expected to match insertion.
        For Each record As zalbeDex.EDI_ZA200 In CType(list, IEnumerable)
            seen.Add(record.ZA_DOKNR)
        Next
        Assert.Equal({"R-1", "R-2"}, seen)
        ' Item is zero-based here: index 1 is the second record added.
        Assert.Equal("R-2", list.Item(1).ZA_DOKNR)
    End Sub

End Class
