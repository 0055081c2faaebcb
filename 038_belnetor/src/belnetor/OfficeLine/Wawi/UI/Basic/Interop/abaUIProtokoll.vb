Imports System.Collections.ObjectModel
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.UI.Basic
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic
Imports Sagede.Core.Tools
Imports Sagede.OfficeLine.Interop90
Imports Sagede.OfficeLine.Shared
Imports belnetor.OfficeLine.Shared

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' Beinhaltet eine Collection von einzelnen Meldungen im Formatierungsprotokoll
    ''' </summary>
    <ProgId("drareLia.abaUIProtokoll")>
    <ComDefaultInterface(GetType(drareLia._abaUIProtokoll))>
    <Guid("a5a70254-a501-4882-b8ff-b0af377161db")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIProtokoll
        Inherits VBCollectionBase(Of abaUIProtokollItem, UiProtokollItem)
        Implements drareLia.abaUIProtokoll

#Region " Interne Variablen und Properties "

        ''' <summary>
        ''' This is the wrapped log. All interface members delegate to it, and the base collection
        ''' class reaches the same object through GetRealList and GetRealEnumerator.
        ''' </summary>
        Private _realObject As UiProtokoll

        ''' <summary>
        ''' COM creation by ProgId needs a public parameterless constructor. It starts with an empty
        ''' log.
        ''' </summary>
        Public Sub New()
            _realObject = New UiProtokoll()
        End Sub

        ''' <summary>
        ''' Keeps the given reference, so several wrappers can share one log.
        ''' abaUIProtokollItem.oParent builds a new wrapper on every read.
        ''' </summary>
        Public Sub New(ByVal realObject As UiProtokoll)
            _realObject = realObject
        End Sub

        Public Function GetRealObject() As UiProtokoll
            Return _realObject
        End Function

#End Region

#Region " Methoden-Implementierungen von drareLia.abaUIProtokoll "

        ''' <summary>
        ''' initialisiert das Protokoll
        ''' </summary>
        ''' <param name="oMan">Mandant</param>
        ''' <param name="lProtokollTyp">Protokolltyp</param>
        ''' <param name="lImportID">ImportID</param>
        ''' <param name="lProtokollID">ProtokollID</param>
        ''' <returns>Wurden Daten gefunden = True</returns>
        Public Function Initialize(ByVal oMan As OLSysIInterop90.Mandant, ByVal lProtokollTyp As drareLia.UIProtokollTypen,
                     ByVal lImportID As Integer, ByVal lProtokollID As Integer) As Boolean _
                                              Implements drareLia.abaUIProtokoll.Initialize

            ' A Nothing oMan throws NullReferenceException on GetRealObject.
            Return _realObject.Initialize(CType(oMan, Mandant).GetRealObject, lProtokollTyp, lImportID, lProtokollID)
        End Function

        ''' <summary>
        ''' Speichert das Importprotokoll
        ''' </summary>
        ''' <returns>True=Erfolgreich</returns>
        Function bSave() As Boolean Implements drareLia.abaUIProtokoll.bSave
            Return _realObject.Save()
        End Function

        ''' <summary>
        ''' Löscht die Collection
        ''' </summary>
        Sub Clear() Implements drareLia.abaUIProtokoll.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' Liefert die Anzahl der Positionen in der Collection.
        ''' </summary>
        ''' <returns>Anzahl. Minimum = 0 (Leere Liste)</returns>
        Function Count() As Integer Implements drareLia.abaUIProtokoll.Count
            Return GetRealList.Count
        End Function

        ''' <summary>
        ''' Liefert Tabellennamen des Importprotokolls zurück
        ''' </summary>
        ''' <returns>TabellenName als string</returns>
        Function sGetTableName() As String Implements drareLia.abaUIProtokoll.sGetTableName
            Return _realObject.GetTableName()
        End Function

        ''' <summary>
        ''' Liefert die Import-ID
        ''' </summary>
        ReadOnly Property lImportID() As Integer Implements drareLia.abaUIProtokoll.lImportID
            Get
                Return _realObject.ImportId
            End Get
        End Property

        ''' <summary>
        ''' Liefert die Protokoll-ID
        ''' </summary>
        ReadOnly Property lProtokollID() As Integer Implements drareLia.abaUIProtokoll.lProtokollID
            Get
                Return _realObject.ProtokollId
            End Get
        End Property

        ''' <summary>
        ''' Liefert den Protokolltyp
        ''' </summary>
        Public ReadOnly Property ProtokollTyp() As drareLia.UIProtokollTypen Implements drareLia.abaUIProtokoll.ProtokollTyp
            Get
                Return _realObject.ProtokollTyp
            End Get
        End Property

        ''' <summary>
        ''' Fügt einen Meldungseintrag in die Protokoll-Collection ein und liefert das neue ProtokollItem zurück.
        ''' </summary>
        ''' <param name="sKey">Key in Form von ReturnWert des Export-/Importmoduls</param>
        ''' <param name="sMeldung">Meldung</param>
        ''' <returns>Das neue ProtokollItem-Objekt</returns>
        Function oAddError(ByVal sKey As String, ByVal sMeldung As String) As drareLia.abaUIProtokollItem _
                                              Implements drareLia.abaUIProtokoll.oAddError
            Call COMInteropHelper.HandleString(sKey)
            Call COMInteropHelper.HandleString(sMeldung)

            ' Each call returns a new wrapper around the item the log created. Comparing two
            ' wrappers for identity tells nothing about the items.
            Return New abaUIProtokollItem(_realObject.AddError(sKey, sMeldung))
        End Function

        ''' <summary>
        ''' Fügt einen Meldungseintrag in die Protokoll-Collection ein und liefert das neue ProtokollItem zurück.
        ''' </summary>
        ''' <param name="sKey">Key in Form von ReturnWert des Export-/Importmoduls</param>
        ''' <param name="sMeldung">Meldung</param>
        ''' <returns>Das neue ProtokollItem-Objekt</returns>
        Public Function oAddInfo(ByVal sKey As String, ByVal sMeldung As String) As drareLia.abaUIProtokollItem _
                                              Implements drareLia.abaUIProtokoll.oAddInfo
            Call COMInteropHelper.HandleString(sKey)
            Call COMInteropHelper.HandleString(sMeldung)

            Return New abaUIProtokollItem(_realObject.AddInfo(sKey, sMeldung))
        End Function

        ''' <summary>
        ''' Fügt einen Meldungseintrag in die Protokoll-Collection ein und liefert das neue ProtokollItem zurück.
        ''' </summary>
        ''' <param name="sKey">Key in Form von ReturnWert des Export-/Importmoduls</param>
        ''' <param name="sMeldung">Meldung</param>
        ''' <returns>Das neue ProtokollItem-Objekt</returns>
        Function oAddItem(ByVal sKey As String, ByVal sMeldung As String, ByVal sSource As String, ByVal lTyp As drareLia.UITraceLevel) As drareLia.abaUIProtokollItem _
                                              Implements drareLia.abaUIProtokoll.oAddItem
            Call COMInteropHelper.HandleString(sKey)
            Call COMInteropHelper.HandleString(sMeldung)
            Call COMInteropHelper.HandleString(sSource)

            ' The enum conversion is by numeric value. UITraceLevel and TraceLevel must keep
            ' matching values, or items are stored with the wrong level.
            Return New abaUIProtokollItem(_realObject.AddItem(sKey, sMeldung, sSource, CType(lTyp, TraceLevel)))
        End Function

        ''' <summary>
        ''' Fügt einen Meldungseintrag in die Protokoll-Collection ein und liefert das neue ProtokollItem zurück.
        ''' </summary>
        ''' <param name="sKey">Key in Form von ReturnWert des Export-/Importmoduls</param>
        ''' <param name="sMeldung">Meldung</param>
        ''' <returns>Das neue ProtokollItem-Objekt</returns>
        Public Function oAddWarning(ByVal sKey As String, ByVal sMeldung As String) As drareLia.abaUIProtokollItem _
                                              Implements drareLia.abaUIProtokoll.oAddWarning
            Call COMInteropHelper.HandleString(sKey)
            Call COMInteropHelper.HandleString(sMeldung)

            Return New abaUIProtokollItem(_realObject.AddWarning(sKey, sMeldung))
        End Function

        ''' <summary>
        ''' Takes the host's errors into the log. oErrors must be the interop ErrorCollection class.
        ''' </summary>
        Public Sub AppendErrors(ByVal oErrors As OLSysIInterop90.ErrorCollection) Implements drareLia.abaUIProtokoll.AppendErrors
            _realObject.AppendErrors(CType(oErrors, ErrorCollection).GetRealObject)
        End Sub

        ''' <summary>
        ''' Liefert die Anzahl der Fehlermeldungen zurück
        ''' </summary>
        ''' <returns>Anzahl der Fehlermeldungen</returns>
        Function lCountErrors() As Integer Implements drareLia.abaUIProtokoll.lCountErrors
            Return _realObject.CountErrors()
        End Function

        ''' <summary>
        ''' Liefert die Anzahl der Infomeldungen zurück
        ''' </summary>
        ''' <returns>Anzahl der Infomeldungen</returns>
        Function lCountInfos() As Integer Implements drareLia.abaUIProtokoll.lCountInfos
            Return _realObject.CountInfos()
        End Function

        ''' <summary>
        ''' Liefert die Anzahl der Warnings zurück
        ''' </summary>
        ''' <returns>Anzahl der Warnings</returns>
        Function lCountWarnings() As Integer Implements drareLia.abaUIProtokoll.lCountWarnings
            Return _realObject.CountWarnings()
        End Function


        ''' <summary>
        ''' Entfernt ein abaUIProtokollItem aus der Protokoll-Collection.
        ''' </summary>
        ''' <param name="lIndex">Der Positionsindex des zu entfernenden Items.</param>
        Public Sub Remove(ByVal lIndex As Integer) Implements drareLia.abaUIProtokoll.Remove
            ' Removal by index goes through the base class. Removal by key (RemoveByKey) goes
            ' straight to the wrapped log.
            Me.RemoveAt(lIndex)
        End Sub

        ''' <summary>
        ''' Entfernt ein abaUIProtokollItem aus der Protokoll-Collection.
        ''' </summary>
        ''' <param name="sKey">Key bzw. Source des abaUIProtokollItem'.</param>
        Public Sub RemoveByKey(ByVal sKey As String) Implements drareLia.abaUIProtokoll.RemoveByKey
            Call COMInteropHelper.HandleString(sKey)

            _realObject.Remove(sKey)
        End Sub

#End Region

#Region " Collection-Properties "

        ''' <summary>
        ''' Liefert einen Verweis auf ein abaUIProtokollItem.
        ''' </summary>
        ''' <param name="Index">Der einsbasierte Index des Zugriffs.</param>
        Public ReadOnly Property oItem(ByVal Index As Integer) As drareLia.abaUIProtokollItem Implements drareLia.abaUIProtokoll.oItem
            Get
                ' The COM side is one-based. Index 1 reads element 0 of the wrapped log.
                Return New abaUIProtokollItem(_realObject.Item(Index - 1))
            End Get
        End Property

        ''' <summary>
        ''' Liefert einen Verweis auf ein abaUIProtokollItem.
        ''' </summary>
        ''' <param name="sKey">Key bzw. Source des abaUIProtokollItem'.</param>
        Public ReadOnly Property oItemByKey(ByVal sKey As String) As drareLia.abaUIProtokollItem Implements drareLia.abaUIProtokoll.oItemByKey
            Get
                Call COMInteropHelper.HandleString(sKey)

                ' The key lookup goes to the wrapped log, not to the base class. GetRealItem
                ' returns Nothing for every key.
                Return New abaUIProtokollItem(_realObject.Item(sKey))
            End Get
        End Property

        ''' <summary>
        ''' CLR spezifischer Enumerator.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.IEnumerator Implements drareLia.abaUIProtokoll.GetEnumerator
            ' GetEnumerator, GetEnumerator2 and IEnumerable.GetEnumerator all end in the base
            ' enumerator, so For Each behaves the same on every path.
            Return GetEnumerator2()
        End Function

        ''' <summary>
        ''' Dieser Wrapper ist für die Collection-Enumeration zuständig
        ''' Der GetEnumerator ist aufgrund einer Interface-Vorgabe
        ''' "hidden" implementiert und wird auf die Methode "GetEnumerator2"
        ''' weitergeleitet.
        ''' </summary>
        Public Function GetEnumerator2() As System.Collections.IEnumerator Implements drareLia.abaUIProtokoll.GetEnumerator2
            Return MyBase.GetEnumerator
        End Function

        ''' <summary>
        ''' Dieser Wrapper ist für die Collection-Enumeration zuständig
        ''' Der GetEnumerator ist aufgrund einer Interface-Vorgabe
        ''' "hidden" implementiert und wird auf die Methode "GetEnumerator2"
        ''' weitergeleitet.
        ''' </summary>
        Private Function VBGetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return GetEnumerator2()
        End Function

        ''' <summary>
        ''' Supplies the wrapped log's own enumerator to the base class.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for any key. Key access on this class goes through oItemByKey.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealItem(ByVal index As String) As UiProtokollItem
            Get
                Call COMInteropHelper.HandleString(index)

                Return Nothing
            End Get
        End Property

#End Region

        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of UiProtokollItem)
            Get
                ' New(Nothing) leaves the field empty. In that case the base class gets a fresh
                ' empty log instead of Nothing. Members that use _realObject directly are not
                ' covered by this fallback.
                If _realObject Is Nothing Then
                    _realObject = New UiProtokoll
                End If

                Return _realObject
            End Get
        End Property
    End Class
End Namespace
