' Lets COM callers read and write an underlying EDI_ZA250 record through zalbeDex.EDI_ZA250. The
' only state is that record in _realObject, and Clear and every property forward to it. The
' parameterless constructor serves COM activation and creates a new record. The other constructor
' wraps an existing record, as EDI_ZA250Col.Item does, and GetRealObject hands it back for
' EDI_ZA250Col.Add. Unlike EDI_ZA200, the record carries a single ZA_Grund and ZA_BETRAG pair
' instead of numbered groups.
Option Explicit On

Namespace belnetor.OfficeLine.Wawi.Edifact.ZA.Interop
    <System.Runtime.InteropServices.ProgId("zalbeDex.EDI_ZA250")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(zalbeDex._EDI_ZA250))> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("21fad68d-2166-4f82-a530-6ff393a15bde")> _
    Public Class EDI_ZA250
        Implements zalbeDex.EDI_ZA250

        ''' <summary>
        ''' Set only by the constructors; if it is Nothing, every member below throws
        ''' NullReferenceException.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA250
            Return _realObject
        End Function

        Public Sub Clear() Implements zalbeDex.EDI_ZA250.Clear
            _realObject.clear()
        End Sub

        ''' <summary>
        ''' A 16-bit Short, limited to -32768 to 32767 and passed through unchecked.
        ''' </summary>
        Public Property ZA_Belegezaehler() As Short Implements zalbeDex.EDI_ZA250.ZA_Belegezaehler
            Get
                Return _realObject.ZA_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.ZA_Belegezaehler = value
            End Set
        End Property

        Public Property ZA_Fehlernummer() As Integer Implements zalbeDex.EDI_ZA250.ZA_Fehlernummer
            Get
                Return _realObject.ZA_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.ZA_Fehlernummer = value
            End Set
        End Property

        Public Property ZA_Fehlertext() As String Implements zalbeDex.EDI_ZA250.ZA_Fehlertext
            Get
                Return _realObject.ZA_Fehlertext
            End Get
            Set(ByVal value As String)
                _realObject.ZA_Fehlertext = value
            End Set
        End Property

        Public Property ZA_Grund() As String Implements zalbeDex.EDI_ZA250.ZA_Grund
            Get
                Return _realObject.ZA_Grund
            End Get
            Set(ByVal value As String)
                _realObject.ZA_Grund = value
            End Set
        End Property


        ''' <summary>
        ''' A Double, so decimal amounts are held as the nearest binary fraction.
        ''' </summary>
        Public Property ZA_BETRAG() As Double Implements zalbeDex.EDI_ZA250.ZA_BETRAG
            Get
                Return _realObject.ZA_BETRAG
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BETRAG = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike EDI_ZA200, implements only the _Stammdaten member. A read wraps the record's
        ''' collection anew each time and passes Nothing through as Nothing.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements OLSysIInterop90._Stammdaten.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' CType throws InvalidCastException unless the value is the library's own
                    ' UserPropertyCollection wrapper; the record receives its unwrapped
                    ' collection.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Not part of any interface, so COM clients bound through the zalbeDex interfaces cannot
        ''' reach it.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                ' Only the setter runs the name through HandleString first; the getter forwards
                ' the name unchanged.
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value

            End Set
        End Property
    End Class
End Namespace
