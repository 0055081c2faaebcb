Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' The columns of an import definition. Positions are 0-based, as in abaUIStringCollection.
    ''' </summary>
    <ProgId("drareLia.abaUIImportDefCols")>
    <ComDefaultInterface(GetType(drareLia._abaUIImportDefCols))>
    <Guid("a2bddfde-e241-4a9a-8e04-42aa9d99b8ea")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIImportDefCols
        Inherits VBCollectionBase(Of abaUIImportDefCol, UiImportDefinitionColumn)
        Implements drareLia.abaUIImportDefCols

        ''' <summary>
        ''' The base VBCollectionBase reaches this list through GetRealList and GetRealEnumerator.
        ''' Reading, removal and enumeration therefore go through the base class, while Add and
        ''' Clear call the list directly.
        ''' </summary>
        Private _realObject As UiImportDefinitionColumns

        ''' <summary>
        ''' This is parameterless for COM creation through the ProgId, and it starts with a new
        ''' UiImportDefinitionColumns.
        ''' </summary>
        Public Sub New()
            _realObject = New UiImportDefinitionColumns
        End Sub

        Public Sub New(ByVal realObject As UiImportDefinitionColumns)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UiImportDefinitionColumns
            Return _realObject
        End Function

        ''' <summary>
        ''' The argument must be this library's abaUIImportDefCol class. CType throws
        ''' InvalidCastException for any other implementation of the interface, and a Nothing
        ''' argument fails at the GetRealObject call.
        ''' </summary>
        Public Sub Add(ByVal oImportDefCol As drareLia.abaUIImportDefCol) Implements drareLia.abaUIImportDefCols.Add
            _realObject.Add(CType(oImportDefCol, abaUIImportDefCol).GetRealObject)
        End Sub

        ''' <summary>
        ''' Removal goes through the base class's RemoveAt, which works on the list that GetRealList
        ''' returns.
        ''' </summary>
        Public Sub Remove(ByVal Index As Integer) Implements drareLia.abaUIImportDefCols.Remove
            MyBase.RemoveAt(Index)
        End Sub

        Public Function Count() As Integer Implements drareLia.abaUIImportDefCols.Count
            Return MyBase.nCount()
        End Function

        Public Sub Clear() Implements drareLia.abaUIImportDefCols.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Item is Private, so .NET callers of the class don't see it, yet COM clients reach it as
        ''' the interface's default Item. Index is an Object and passes unchanged to the base Item.
        ''' </summary>
        Private ReadOnly Property Item(ByVal Index As Object) As drareLia.abaUIImportDefCol Implements drareLia.abaUIImportDefCols.Item
            Get
                Return MyBase.Item(Index)
            End Get
        End Property

        ''' <summary>
        ''' One method implements both the interface's GetEnumerator and IEnumerable.GetEnumerator,
        ''' so For Each over either view uses the base enumerator.
        ''' </summary>
        Public Overrides Function GetEnumerator() As System.Collections.IEnumerator Implements drareLia.abaUIImportDefCols.GetEnumerator, System.Collections.IEnumerable.GetEnumerator
            Return MyBase.GetEnumerator
        End Function

        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' This returns Nothing for every key, so no column is ever found by a String key.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As UiImportDefinitionColumn
            Get
                Return Nothing
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of UiImportDefinitionColumn)
            Get
                Return _realObject
            End Get
        End Property

    End Class
End Namespace
