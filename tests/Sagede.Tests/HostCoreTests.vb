Imports Sagede.OfficeLine.Engine
Imports Sagede.Shared.Tools

''' <summary>
''' The host's part as a COM add-in meets it: it walks an add-in's collection wrapper.
''' </summary>
<Collection("SQL Server stand-in")>
Public Class HostCoreTests

    Private ReadOnly _fixture As SqlServerFixture

    Public Sub New(fixture As SqlServerFixture)
        _fixture = fixture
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
        For Each record As zalbeDex.EDI_ZA200 In CType(list, IEnumerable)
            seen.Add(record.ZA_DOKNR)
        Next
        Assert.Equal({"R-1", "R-2"}, seen)
        Assert.Equal("R-2", list.Item(1).ZA_DOKNR)
    End Sub

End Class
