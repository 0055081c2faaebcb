' Exposes a .NET EDI_BestPosText object to COM under the ProgId selviMex.EDI_BestPosText and
' forwards every member to the wrapped instance. It carries five text slots, a position number and
' user properties, all stored only on the real object. EDI_BestPosTextCol unwraps instances
' through GetRealObject when adding, and it wraps stored objects again when a COM client reads
' Item. Only the user-property members add logic beyond forwarding.
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

    <System.Runtime.InteropServices.ProgId("selviMex.EDI_BestPosText")> _
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
   <System.Runtime.InteropServices.ComDefaultInterface(GetType(selviMex._EDI_BestPosText))> _
    <System.Runtime.InteropServices.Guid("4ededcd9-4bbb-451b-bbdf-0bfbf1c5e860")> _
    Public Class EDI_BestPosText
        Implements selviMex.EDI_BestPosText

        ''' <summary>
        ''' The single backing object; each constructor assigns it once, and no member replaces it.
        ''' </summary>
        Private _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText

        ''' <summary>
        ''' A Nothing argument is stored as is, and every later member call then throws a
        ''' NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' COM creation uses this constructor, which starts from a fresh underlying text object.
        ''' </summary>
        Public Sub New()
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText()
        End Sub

        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_BestPosText
            Return _realObject
        End Function

        Public Sub Clear() Implements selviMex.EDI_BestPosText.Clear
            _realObject.Clear()
        End Sub

        ''' <summary>
        ''' BE_Text1 to BE_Text5 are independent String pass-throughs; the wrapper applies no
        ''' trimming, length limit or joining between them.
        ''' </summary>
        Public Property BE_Text1() As String Implements selviMex.EDI_BestPosText.BE_Text1
            Get
                Return _realObject.BE_Text1
            End Get
            Set(ByVal value As String)
                _realObject.BE_Text1 = value
            End Set
        End Property

        Public Property BE_Text2() As String Implements selviMex.EDI_BestPosText.BE_Text2
            Get
                Return _realObject.BE_Text2
            End Get
            Set(ByVal value As String)
                _realObject.BE_Text2 = value
            End Set
        End Property

        Public Property BE_Text3() As String Implements selviMex.EDI_BestPosText.BE_Text3
            Get
                Return _realObject.BE_Text3
            End Get
            Set(ByVal value As String)
                _realObject.BE_Text3 = value
            End Set
        End Property

        Public Property BE_Text4() As String Implements selviMex.EDI_BestPosText.BE_Text4
            Get
                Return _realObject.BE_Text4
            End Get
            Set(ByVal value As String)
                _realObject.BE_Text4 = value
            End Set
        End Property

        Public Property BE_Text5() As String Implements selviMex.EDI_BestPosText.BE_Text5
            Get
                Return _realObject.BE_Text5
            End Get
            Set(ByVal value As String)
                _realObject.BE_Text5 = value
            End Set
        End Property


        ''' <summary>
        ''' The COM name BE_PosNr maps to BE_PosNummer on the real object, the same mapping
        ''' EDI_BestPos uses.
        ''' </summary>
        Public Property BE_PosNr() As String Implements selviMex.EDI_BestPosText.BE_PosNr
            Get
                Return _realObject.BE_PosNummer
            End Get
            Set(ByVal value As String)
                _realObject.BE_PosNummer = value
            End Set
        End Property

        ''' <summary>
        ''' Nothing passes through both ways. Otherwise each read builds a new Interop90 wrapper
        ''' around the underlying collection, and each write unwraps the argument.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_BestPosText.UserProperties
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
                    ' Only the Sagede.OfficeLine.Interop90 implementation passes this cast;
                    ' anything else raises InvalidCastException.
                    _realObject.UserProperties = CType(value, Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        Public Property UserDefinedProperty(ByVal name As String) As Object Implements selviMex.EDI_BestPosText.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As Object)
                ' The name goes through COMInteropHelper.HandleString only on writes; the getter
                ' passes it unchanged.
                Sagede.Core.Tools.COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property

    End Class
End Namespace
