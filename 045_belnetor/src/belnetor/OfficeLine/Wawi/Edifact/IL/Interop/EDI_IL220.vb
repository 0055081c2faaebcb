' Exposes the EDI_IL220 record, which holds five free-text lines, to COM through a single
' forwarding wrapper; no list wrapper is declared here. Each property reads or writes the
' same-named record member without conversion. The record can be created new by COM or wrapped
' from .NET code and handed back through GetRealObject.
Imports Sagede.Core.Tools
Imports System.Runtime.InteropServices

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop
    
    ''' <summary>
    ''' ClassInterfaceType.None limits COM access to the selreLio interfaces, with _EDI_IL220 as the
    ''' default. The ProgId and Guid are fixed registration identifiers.
    ''' </summary>
    <ProgId("selreLio.EDI_IL220")>
    <Guid("4d56b820-a2e3-4707-bcc4-3c4d9aaff2f8")>
    <ClassInterface(ClassInterfaceType.None)>
    <ComDefaultInterface(GetType(selreLio._EDI_IL220))>
    Public Class EDI_IL220
        Implements selreLio.EDI_IL220
        ''' <summary>
        ''' Only state of the wrapper; if it is Nothing, every member throws a
        ''' NullReferenceException.
        ''' </summary>
        Private _realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL220
        ''' <summary>
        ''' Shares the given record, so changes made through COM appear in the .NET caller's object.
        ''' </summary>
        Public Sub New(realObject As OfficeLine.Wawi.Edifact.IL.EDI_IL220)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' COM activation creates a new record through this constructor.
        ''' </summary>
        Public Sub New()
            _realObject = New OfficeLine.Wawi.Edifact.IL.EDI_IL220
        End Sub

        Public Function GetRealObject() As OfficeLine.Wawi.Edifact.IL.EDI_IL220
            Return _realObject
        End Function

        ''' <summary>
        ''' The record's own clear decides what is reset.
        ''' </summary>
        Public Sub Clear() Implements selreLio.EDI_IL220.Clear
            _realObject.clear()
        End Sub

        ''' <summary>
        ''' Short on both sides, so COM values must fit -32768 through 32767.
        ''' </summary>
        Public Property IL_Belegezaehler As Short Implements selreLio.EDI_IL220.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set
                _realObject.IL_Belegezaehler = Value
            End Set
        End Property

        Public Property IL_HierarchieID As String Implements selreLio.EDI_IL220.IL_HierarchieID
            Get
                Return _realObject.IL_HierarchieID
            End Get
            Set
                _realObject.IL_HierarchieID = Value
            End Set
        End Property

        Public Property IL_HierarchieStammID As String Implements selreLio.EDI_IL220.IL_HierarchieStammID
            Get
                Return _realObject.IL_HierarchieStammID
            End Get
            Set
                _realObject.IL_HierarchieStammID = Value
            End Set
        End Property

        Public Property IL_VERSION As String Implements selreLio.EDI_IL220.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set
                _realObject.IL_VERSION = Value
            End Set
        End Property

        ''' <summary>
        ''' Each of the five text properties passes its string through unchanged; no length limit or
        ''' trimming is applied here.
        ''' </summary>
        Public Property IL_Text1 As String Implements selreLio.EDI_IL220.IL_Text1
            Get
                Return _realObject.IL_Text1
            End Get
            Set
                _realObject.IL_Text1 = Value
            End Set
        End Property

        Public Property IL_Text2 As String Implements selreLio.EDI_IL220.IL_Text2
            Get
                Return _realObject.IL_Text2
            End Get
            Set
                _realObject.IL_Text2 = Value
            End Set
        End Property

        Public Property IL_Text3 As String Implements selreLio.EDI_IL220.IL_Text3
            Get
                Return _realObject.IL_Text3
            End Get
            Set
                _realObject.IL_Text3 = Value
            End Set
        End Property

        Public Property IL_Text4 As String Implements selreLio.EDI_IL220.IL_Text4
            Get
                Return _realObject.IL_Text4
            End Get
            Set
                _realObject.IL_Text4 = Value
            End Set
        End Property

        Public Property IL_Text5 As String Implements selreLio.EDI_IL220.IL_Text5
            Get
                Return _realObject.IL_Text5
            End Get
            Set
                _realObject.IL_Text5 = Value
            End Set
        End Property

        Public Property IL_Fehlernummer As Integer Implements selreLio.EDI_IL220.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set
                _realObject.IL_Fehlernummer = Value
            End Set
        End Property

        Public Property IL_Fehlertext As String Implements selreLio.EDI_IL220.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set
                _realObject.IL_Fehlertext = Value
            End Set
        End Property

        ''' <summary>
        ''' A new collection wrapper is returned on each read, or Nothing when the record has no
        ''' collection.
        ''' </summary>
        Public Property UserProperties As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL220.UserProperties
            Get
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    Return New Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set
                If Value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' Only the interop UserPropertyCollection wrapper class can be unwrapped; any
                    ' other value fails the cast with an InvalidCastException.
                    _realObject.UserProperties = CType(Value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Writes run name through COMInteropHelper.HandleString first, while reads use it as
        ''' received.
        ''' </summary>
        Public Property UserDefinedProperty(name As String) As Object Implements selreLio.EDI_IL220.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = Value
            End Set
        End Property
    End Class
    
End Namespace
