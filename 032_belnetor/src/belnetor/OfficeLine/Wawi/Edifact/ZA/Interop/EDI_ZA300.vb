' Lets COM callers read and write an underlying EDI_ZA300 record through zalbeDex.EDI_ZA300. Its
' only state is that record in _realObject, and Clear and every property forward to it without
' checks. The parameterless constructor serves COM activation and creates a new record. The other
' constructor wraps an existing one, as EDI_ZA300Col.Item does, and GetRealObject returns it for
' EDI_ZA300Col.Add. The record has a version string, a count, an error number and text, and three
' Double amounts.
Option Explicit On

Namespace belnetor.OfficeLine.Wawi.Edifact.ZA.Interop
    <System.Runtime.InteropServices.ProgId("zalbeDex.EDI_ZA300")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(zalbeDex._EDI_ZA300))> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("488e7e0f-8ca6-4bbf-bb94-9851cd3e8f9c")> _
    Public Class EDI_ZA300
        Implements zalbeDex.EDI_ZA300

        ''' <summary>
        ''' Assigned only in the constructors; a Nothing here makes every forwarding call throw
        ''' NullReferenceException.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300

        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300)
            _realObject = realObject
        End Sub

        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.ZA.EDI_ZA300
            Return _realObject
        End Function

        Public Sub Clear() Implements zalbeDex.EDI_ZA300.Clear
            _realObject.clear()
        End Sub


        ''' <summary>
        ''' A Short, so only values from -32768 to 32767 fit.
        ''' </summary>
        Public Property ZA_Belegezaehler() As Short Implements zalbeDex.EDI_ZA300.ZA_Belegezaehler
            Get
                Return _realObject.ZA_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.ZA_Belegezaehler = value
            End Set
        End Property


        ''' <summary>
        ''' Carried as a string and passed through as given; no format is checked.
        ''' </summary>
        Public Property ZA_VERSION() As String Implements zalbeDex.EDI_ZA300.ZA_VERSION
            Get
                Return _realObject.ZA_VERSION
            End Get
            Set(ByVal value As String)
                _realObject.ZA_VERSION = value
            End Set
        End Property

        Public Property ZA_Fehlernummer() As Integer Implements zalbeDex.EDI_ZA300.ZA_Fehlernummer
            Get
                Return _realObject.ZA_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.ZA_Fehlernummer = value
            End Set
        End Property

        Public Property ZA_Fehlertext() As String Implements zalbeDex.EDI_ZA300.ZA_Fehlertext
            Get
                Return _realObject.ZA_Fehlertext
            End Get
            Set(ByVal value As String)
                _realObject.ZA_Fehlertext = value
            End Set
        End Property

        ''' <summary>
        ''' This amount and the two that follow are separate Doubles. Nothing here sums or compares
        ''' them, so any relation between them lives in the record or its users. Being binary
        ''' floating values, a decimal such as 0.1 is held as the nearest binary fraction.
        ''' </summary>
        Public Property ZA_Zahlbetrag() As Double Implements zalbeDex.EDI_ZA300.ZA_Zahlbetrag
            Get
                Return _realObject.ZA_Zahlbetrag
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_Zahlbetrag = value
            End Set
        End Property

        Public Property ZA_UeberwBetrag() As Double Implements zalbeDex.EDI_ZA300.ZA_UeberwBetrag
            Get
                Return _realObject.ZA_UeberwBetrag
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_UeberwBetrag = value
            End Set
        End Property

        Public Property ZA_BerichtBetrag() As Double Implements zalbeDex.EDI_ZA300.ZA_BerichtBetrag
            Get
                Return _realObject.ZA_BerichtBetrag
            End Get
            Set(ByVal value As Double)
                _realObject.ZA_BerichtBetrag = value
            End Set
        End Property


        ''' <summary>
        ''' Only the _Stammdaten interface member is implemented. A Nothing collection reads as
        ''' Nothing, and any other collection is wrapped anew on each read, so repeated reads give
        ''' different COM objects.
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
                    ' UserPropertyCollection wrapper; the record then receives the unwrapped
                    ' collection.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Implements no interface member, so it is not visible to COM clients bound through the
        ''' zalbeDex interfaces.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As Object
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                ' Only writes pass the name through HandleString; reads forward it untouched.
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value

            End Set
        End Property
    End Class
End Namespace
