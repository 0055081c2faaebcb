' Exposes a .NET EDI_Best50 object to COM under the ProgId selviMex.EDI_Best50 and forwards each
' interface member to the wrapped instance in _realObject. The wrapper keeps no data of its own,
' so COM callers and .NET code that share the real object see the same values. Either constructor
' fills _realObject. COM activation uses the parameterless one, while .NET code can wrap an
' existing object and get it back with GetRealObject. Only the user-property members do more than
' forward: they convert between the Interop90 collection wrapper and the underlying collection,
' and they pass Nothing through in both directions.
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

    ''' <summary>
    ''' The ProgId, the fixed Guid and ComDefaultInterface decide how COM clients create and see
    ''' this class. With ClassInterfaceType.None no class interface is generated, so COM sees the
    ''' members of selviMex._EDI_Best50 by default. Changing the Guid or the ProgId breaks clients
    ''' that are registered against the current values.
    ''' </summary>
    <System.Runtime.InteropServices.ProgId("selviMex.EDI_Best50")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selviMex._EDI_Best50))> _
    <System.Runtime.InteropServices.Guid("22e6a99c-dbcb-47d3-9981-8ee7260599a7")> _
    Public Class EDI_Best50
        Implements selviMex.EDI_Best50


        ''' <summary>
        ''' Set by both constructors and never reassigned, so every member forwards to the same
        ''' object for the whole life of the wrapper.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best50

        ''' <summary>
        ''' A Nothing argument is stored as given, and every later member call then fails with a
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best50)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best50()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best50
            Return _realObject
        End Function

        Public Sub Clear() Implements selviMex.EDI_Best50.Clear
            _realObject.Clear()
        End Sub

        Public Property BE_AbsenderBez() As String Implements selviMex.EDI_Best50.BE_AbsenderBez
            Get
                Return _realObject.BE_AbsenderBez
            End Get
            Set(ByVal value As String)
                _realObject.BE_AbsenderBez = value
            End Set
        End Property

        Public Property BE_ErstellDatum() As String Implements selviMex.EDI_Best50.BE_ErstellDatum
            Get
                Return _realObject.BE_ErstellDatum
            End Get
            Set(ByVal value As String)
                _realObject.BE_ErstellDatum = value
            End Set
        End Property

        Public Property BE_ErstellZeit() As String Implements selviMex.EDI_Best50.BE_ErstellZeit
            Get
                Return _realObject.BE_ErstellZeit
            End Get
            Set(ByVal value As String)
                _realObject.BE_ErstellZeit = value
            End Set
        End Property

        Public Property BE_TestKZ() As String Implements selviMex.EDI_Best50.BE_TestKZ
            Get
                Return _realObject.BE_TestKZ
            End Get
            Set(ByVal value As String)
                _realObject.BE_TestKZ = value
            End Set
        End Property

        Public Property BE_Passwort() As String Implements selviMex.EDI_Best50.BE_Passwort
            Get
                Return _realObject.BE_Passwort
            End Get
            Set(ByVal value As String)
                _realObject.BE_Passwort = value
            End Set
        End Property

        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_Best50.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    ' A new Interop90 wrapper is built on each read, so two reads return distinct
                    ' wrapper objects.
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If

            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' The cast accepts only the Sagede.OfficeLine.Interop90 implementation; any
                    ' other object implementing the COM interface raises InvalidCastException
                    ' here.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        Public Property UserDefinedProperty(ByVal name As String) As Object Implements selviMex.EDI_Best50.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                ' Only the setter passes the name through COMInteropHelper.HandleString before
                ' using it as the key; the getter uses the name as received.
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property

    End Class
End Namespace
