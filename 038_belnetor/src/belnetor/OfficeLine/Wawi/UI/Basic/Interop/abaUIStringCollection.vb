Imports System.Runtime.InteropServices
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools
Imports belnetor.OfficeLine.Wawi.UI.Basic.Helper

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' COM collection of strings that wraps UiStringCollection. The preview of abaUIFileImporter
    ''' returns its field values in this form.
    ''' </summary>
    <ProgId("drareLia.abaUIStringCollection")>
    <ComDefaultInterface(GetType(drareLia._abaUIStringCollection))>
    <Guid("1670c323-a0bf-4d1f-bece-6d991ee76904")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIStringCollection
        Inherits VBCollectionBase(Of abaUIStringCollectionItem, UiStringCollectionItem)
        Implements drareLia.abaUIStringCollection

#Region " Interne Variablen und Properties "

        Private _realObject As UiStringCollection

        Public Sub New()
            _realObject = New UiStringCollection
        End Sub

        Public Sub New(ByVal realObject As UiStringCollection)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UiStringCollection
            Return _realObject
        End Function

#End Region

#Region " drareLia.abaUIStringCollection-Implementierungen "

        ''' <summary>
        ''' Fügt einen String in die abaStringCollection ein
        ''' </summary>
        ''' <param name="sValue">Der einzufügende String</param>
        Public Sub Add(ByVal sValue As String) Implements drareLia.abaUIStringCollection.Add
            ' Add sets only the value and no CollectionKey. The item keeps whatever key the new
            ' UiStringCollectionItem or UiStringCollection.Add gives it.
            Call COMInteropHelper.HandleString(sValue)

            ' UiStringCollectionItem anlegen
            Dim collItem As New UiStringCollectionItem

            ' Eigenschaften Zuweisen
            collItem.Item = sValue

            ' Item anfügen
            _realObject.Add(collItem)

            ' Speicher frei geben
            collItem = Nothing
        End Sub

        ''' <summary>
        ''' Liefert die Anzahl der Objekte in der Collection
        ''' </summary>
        ''' <returns>Anzahl</returns>
        Public Function Count() As Integer Implements drareLia.abaUIStringCollection.Count
            Return MyBase.nCount()
        End Function

        ''' <summary>
        ''' Löscht die Collection
        ''' </summary>
        Public Sub Clear() Implements drareLia.abaUIStringCollection.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Liefert einen Enumerator über die Collection.
        ''' </summary>
        ''' <returns>Ein Enumerator</returns>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements drareLia.abaUIStringCollection.GetEnumerator
            Return GetEnumerator1()
        End Function

        ''' <summary>
        ''' Liefert einen Verweis auf ein StringCollectionItem.
        ''' </summary>
        ''' <param name="Index">Der Index des Zugriffs. Kann entweder ein Ganzzahlenwert für Zugriff per Index oder eine Zeichenfolge für Zugriff per Schlüssel sein.</param>
        Private ReadOnly Property Item(ByVal Index As Object) As drareLia.abaUIStringCollectionItem _
                                              Implements drareLia.abaUIStringCollection.Item
            Get
                ' Private, but it implements the interface member. COM callers reach it through
                ' abaUIStringCollection; .NET code holding the class type does not.
                Return MyBase.Item(Index)
            End Get
        End Property

        ''' <summary>
        ''' Entfernt ein StringCollectionItem aus der abaStringCollection.
        ''' </summary>
        ''' <param name="Index">Der Index des Zugriffs. Kann entweder ein Ganzzahlenwert für Zugriff per Index oder eine Zeichenfolge für Zugriff per Schlüssel sein.</param>
        Public Sub Remove(ByVal Index As Object) Implements drareLia.abaUIStringCollection.Remove
            Dim sKey As String = String.Empty
            Dim nIndex As Integer = 0

            ' A Nothing Index throws NullReferenceException here. A String is handled as a key and
            ' any numeric type as an index. Any other type is ignored without
            ' error.
            If Index.GetType = GetType(String) Then
                sKey = CType(Index, String)

                Call COMInteropHelper.HandleString(sKey)

                _realObject.Remove(sKey)
            ElseIf IsNumeric(Index) Then
                nIndex = CType(Index, Integer)

                ' The index is passed on unchanged, with no one-based adjustment.
                MyBase.RemoveAt(nIndex)
            End If
        End Sub

#End Region

#Region " Collection-Enumeration-Methoden "

        ''' <summary>
        ''' CLR spezifischer Enumerator.
        ''' </summary>
        Function GetEnumerator1() As System.Collections.IEnumerator
            ' All enumeration paths end here, in the base enumerator.
            Return MyBase.GetEnumerator
        End Function

        ''' <summary>
        ''' Dieser Wrapper ist für die Collection-Enumeration zuständig
        ''' Der GetEnumerator ist aufgrund einer Interface-Vorgabe
        ''' "hidden" implementiert und wird auf die Methode "GetEnumerator1"
        ''' weitergeleitet.
        ''' </summary>
        Private Function VBGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator1()
        End Function

        ''' <summary>
        ''' Supplies the wrapped collection's enumerator to the base class.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for every key. Removal by key goes straight to the wrapped collection in
        ''' Remove.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As UiStringCollectionItem
            Get
                Call COMInteropHelper.HandleString(index)

                Return Nothing
            End Get
        End Property

#End Region

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of UiStringCollectionItem)
            Get
                ' Covers New(Nothing): the base class gets an empty collection instead of Nothing.
                If _realObject Is Nothing Then
                    _realObject = New UiStringCollection
                End If

                Return _realObject
            End Get
        End Property

    End Class
End Namespace
