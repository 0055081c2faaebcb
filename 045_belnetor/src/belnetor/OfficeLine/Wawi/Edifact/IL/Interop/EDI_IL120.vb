' Lets COM clients build and read lists of records through two wrapper classes that hold no data
' of their own. EDI_IL120 forwards each property and Clear to one inner Edifact.IL.EDI_IL120, and
' EDI_IL120col forwards Add, Remove, Count, Clear and Item to one inner Edifact.IL.EDI_IL120col.
' Data goes in when a client creates a record wrapper, sets its fields and passes it to Add, which
' unwraps it with GetRealObject. Data comes out through Item, which wraps the stored record in a
' fresh EDI_IL120. The only state is the inner object each wrapper points to, and nothing is
' cached in the wrapper.
Imports Sagede.OfficeLine.Interop90
Imports Sagede.Core.Tools

Namespace belnetor.OfficeLine.Wawi.Edifact.IL.Interop

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL120
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("16ee07e3-3115-4487-9d04-bc8a39045943"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL120)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL120")> _
    Public Class EDI_IL120
        Implements selreLio.EDI_IL120

        ''' <summary>
        ''' COM-visible wrapper for one address record. Every property reads and writes this inner
        ''' object directly, so the wrapper keeps no state of its own. COM clients bind through the
        ''' fixed GUID and ProgId above. With ClassInterfaceType.None, only the selreLio
        ''' interface is exposed.
        ''' </summary>
        Private _realObject As Edifact.IL.EDI_IL120

        ''' <summary>
        ''' Wraps a record that already exists, such as one taken from EDI_IL120col.Item, so
        ''' property reads and writes go to that record rather than to a new one. Passing Nothing is
        ''' not checked here, and the first member call then fails with a NullReferenceException.
        ''' </summary>
        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL120)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Builds a wrapper over a fresh empty record. COM activation by ProgId needs this
        ''' parameterless constructor, and the result is ready to fill and pass to EDI_IL120col.Add.
        ''' </summary>
        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL120()
        End Sub

        ''' <summary>
        ''' Hands out the inner record itself for .NET callers. EDI_IL120col.Add relies on it to
        ''' store the record rather than the wrapper.
        ''' </summary>
        Public Function GetRealObject() As Edifact.IL.EDI_IL120

            Return _realObject

        End Function

        ''' <summary>
        ''' Delegates entirely to the inner record's Clear, because the wrapper itself has nothing
        ''' to reset.
        ''' </summary>
        Public Sub Clear() Implements selreLio.EDI_IL120.Clear

            _realObject.Clear()

        End Sub

        ''' <summary>
        ''' Typed as Short, so it holds only values from -32768 to 32767.
        ''' </summary>
        Public Property IL_Belegezaehler() As Short Implements selreLio.EDI_IL120.IL_Belegezaehler
            Get
                Return _realObject.IL_Belegezaehler
            End Get
            Set(ByVal value As Short)
                _realObject.IL_Belegezaehler = value
            End Set
        End Property

        ''' <summary>
        ''' Each String property from here on is a plain pass-through. The wrapper does no trimming,
        ''' length check or Nothing check, so the inner record sees exactly what the client wrote.
        ''' </summary>
        Public Property IL_VERSION() As [String] Implements selreLio.EDI_IL120.IL_VERSION
            Get
                Return _realObject.IL_VERSION
            End Get
            Set(ByVal value As [String])
                _realObject.IL_VERSION = value
            End Set
        End Property

        Public Property IL_Adresscode() As [String] Implements selreLio.EDI_IL120.IL_Adresscode
            Get
                Return _realObject.IL_Adresscode
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Adresscode = value
            End Set
        End Property

        Public Property IL_ILN() As [String] Implements selreLio.EDI_IL120.IL_ILN
            Get
                Return _realObject.IL_ILN
            End Get
            Set(ByVal value As [String])
                _realObject.IL_ILN = value
            End Set
        End Property

        Public Property IL_Name1() As [String] Implements selreLio.EDI_IL120.IL_Name1
            Get
                Return _realObject.IL_Name1
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Name1 = value
            End Set
        End Property

        Public Property IL_Name2() As [String] Implements selreLio.EDI_IL120.IL_Name2
            Get
                Return _realObject.IL_Name2
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Name2 = value
            End Set
        End Property

        Public Property IL_Name3() As [String] Implements selreLio.EDI_IL120.IL_Name3
            Get
                Return _realObject.IL_Name3
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Name3 = value
            End Set
        End Property

        Public Property IL_Strasse1() As [String] Implements selreLio.EDI_IL120.IL_Strasse1
            Get
                Return _realObject.IL_Strasse1
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Strasse1 = value
            End Set
        End Property

        Public Property IL_Strasse2() As [String] Implements selreLio.EDI_IL120.IL_Strasse2
            Get
                Return _realObject.IL_Strasse2
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Strasse2 = value
            End Set
        End Property

        Public Property IL_Strasse3() As [String] Implements selreLio.EDI_IL120.IL_Strasse3
            Get
                Return _realObject.IL_Strasse3
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Strasse3 = value
            End Set
        End Property

        Public Property IL_Ort() As [String] Implements selreLio.EDI_IL120.IL_Ort
            Get
                Return _realObject.IL_Ort
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Ort = value
            End Set
        End Property

        Public Property IL_Plz() As [String] Implements selreLio.EDI_IL120.IL_Plz
            Get
                Return _realObject.IL_Plz
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Plz = value
            End Set
        End Property

        Public Property IL_Land() As [String] Implements selreLio.EDI_IL120.IL_Land
            Get
                Return _realObject.IL_Land
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Land = value
            End Set
        End Property

        Public Property IL_UmsatzsteuerID() As [String] Implements selreLio.EDI_IL120.IL_UmsatzsteuerID
            Get
                Return _realObject.IL_UmsatzsteuerID
            End Get
            Set(ByVal value As [String])
                _realObject.IL_UmsatzsteuerID = value
            End Set
        End Property

        Public Property IL_Steuernummer() As [String] Implements selreLio.EDI_IL120.IL_Steuernummer
            Get
                Return _realObject.IL_Steuernummer
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Steuernummer = value
            End Set
        End Property

        Public Property IL_InterneID() As [String] Implements selreLio.EDI_IL120.IL_InterneID
            Get
                Return _realObject.IL_InterneID
            End Get
            Set(ByVal value As [String])
                _realObject.IL_InterneID = value
            End Set
        End Property

        Public Property IL_ExterneID() As [String] Implements selreLio.EDI_IL120.IL_ExterneID
            Get
                Return _realObject.IL_ExterneID
            End Get
            Set(ByVal value As [String])
                _realObject.IL_ExterneID = value
            End Set
        End Property

        Public Property IL_Abteilung() As [String] Implements selreLio.EDI_IL120.IL_Abteilung
            Get
                Return _realObject.IL_Abteilung
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Abteilung = value
            End Set
        End Property

        Public Property IL_Bearbeiter() As [String] Implements selreLio.EDI_IL120.IL_Bearbeiter
            Get
                Return _realObject.IL_Bearbeiter
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Bearbeiter = value
            End Set
        End Property

        Public Property IL_Telefon() As [String] Implements selreLio.EDI_IL120.IL_Telefon
            Get
                Return _realObject.IL_Telefon
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Telefon = value
            End Set
        End Property

        ''' <summary>
        ''' Fehlernummer and Fehlertext are separate pass-throughs that the wrapper does not keep in
        ''' step, so setting one leaves the other as it was.
        ''' </summary>
        Public Property IL_Fehlernummer() As Integer Implements selreLio.EDI_IL120.IL_Fehlernummer
            Get
                Return _realObject.IL_Fehlernummer
            End Get
            Set(ByVal value As Integer)
                _realObject.IL_Fehlernummer = value
            End Set
        End Property
        Public Property IL_KTO() As [String] Implements selreLio.EDI_IL120.IL_KTO
            Get
                Return _realObject.IL_KTO
            End Get
            Set(ByVal value As [String])
                _realObject.IL_KTO = value
            End Set
        End Property

        Public Property IL_Fehlertext() As [String] Implements selreLio.EDI_IL120.IL_Fehlertext
            Get
                Return _realObject.IL_Fehlertext
            End Get
            Set(ByVal value As [String])
                _realObject.IL_Fehlertext = value
            End Set
        End Property

        Public Property IL_BerabeiterTel() As [String] Implements selreLio.EDI_IL120.IL_BerabeiterTel
            Get
                Return _realObject.IL_BerabeiterTel
            End Get
            Set(ByVal value As [String])
                _realObject.IL_BerabeiterTel = value
            End Set
        End Property

        Public Property IL_BearbeiterFax() As [String] Implements selreLio.EDI_IL120.IL_BearbeiterFax
            Get
                Return _realObject.IL_BearbeiterFax
            End Get
            Set(ByVal value As [String])
                _realObject.IL_BearbeiterFax = value
            End Set
        End Property

        Public Property IL_BearbeiterEmail() As [String] Implements selreLio.EDI_IL120.IL_BearbeiterEmail
            Get
                Return _realObject.IL_BearbeiterEmail
            End Get
            Set(ByVal value As [String])
                _realObject.IL_BearbeiterEmail = value
            End Set
        End Property

        ''' <summary>
        ''' Bridges the inner user-property collection to the COM interface type in both directions,
        ''' and maps Nothing to Nothing instead of wrapping it.
        ''' </summary>
        Public Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selreLio.EDI_IL120.UserProperties
            Get
                ' Checked first so that a record without user properties gives COM Nothing rather
                ' than a wrapper around Nothing.
                If _realObject.UserProperties Is Nothing Then
                    Return Nothing
                Else
                    ' A new UserPropertyCollection wrapper is built on every read, so two reads
                    ' return different objects over the same inner collection.
                    Return New UserPropertyCollection(_realObject.UserProperties)
                End If
            End Get
            Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
                If value Is Nothing Then
                    _realObject.UserProperties = Nothing
                Else
                    ' The value must be a UserPropertyCollection from this interop layer, because
                    ' only that class has GetRealObject to unwrap. Any other implementation of the
                    ' interface raises InvalidCastException at the DirectCast.
                    _realObject.UserProperties = DirectCast(value, UserPropertyCollection).GetRealObject
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes one user-defined value by name. The name goes through
        ''' COMInteropHelper.HandleString only on the write path, and reads pass it on unchanged.
        ''' </summary>
        Public Property UserDefinedProperty(ByVal name As String) As System.Object Implements selreLio.EDI_IL120.UserDefinedProperty
            Get
                Return _realObject.UserDefinedProperty(name)
            End Get
            Set(ByVal value As System.Object)
                COMInteropHelper.HandleString(name)
                _realObject.UserDefinedProperty(name) = value
            End Set
        End Property

    End Class

    ''' <summary>
    ''' Dispatch-Interface für EDI_IL120col
    ''' </summary>
    <Global.System.Runtime.InteropServices.GuidAttribute("c4cd83f8-7a04-468a-bac1-f3dfbb718c15"), _
     Global.System.Runtime.InteropServices.ClassInterfaceAttribute(Global.System.Runtime.InteropServices.ClassInterfaceType.None), _
        Global.System.Runtime.InteropServices.ComDefaultInterfaceAttribute(GetType(Global.selreLio._EDI_IL120col)), _
        Global.System.Runtime.InteropServices.ProgIdAttribute("selreLio.EDI_IL120col")> _
    Public Class EDI_IL120col
        Inherits VBCollectionBase(Of EDI_IL120, Edifact.IL.EDI_IL120)
        Implements selreLio.EDI_IL120col

        ''' <summary>
        ''' This inner list is the collection wrapper's only state. Add, Remove, Count, Clear and
        ''' Item all act on it, so the base class and these members see the same items.
        ''' </summary>
        Private _realObject As Edifact.IL.EDI_IL120col

        ''' <summary>
        ''' Wraps an existing inner list, so changes made through this wrapper show up in that list
        ''' for any .NET code holding it.
        ''' </summary>
        Public Sub New(ByVal realObject As Edifact.IL.EDI_IL120col)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' Starts with a new empty inner list, which is the state a COM client gets after creating
        ''' the collection by ProgId.
        ''' </summary>
        Public Sub New()
            _realObject = New Edifact.IL.EDI_IL120col()
        End Sub

        Public Function GetRealObject() As Edifact.IL.EDI_IL120col

            Return _realObject

        End Function

        ''' <summary>
        ''' Stores the unwrapped record, not the wrapper, so later Item results wrap that same
        ''' stored object. The argument must be an EDI_IL120 from this namespace, otherwise
        ''' DirectCast raises InvalidCastException, and Nothing makes the GetRealObject call fail
        ''' with NullReferenceException. ByRef comes from the COM signature, and the caller's
        ''' variable is never reassigned.
        ''' </summary>
        Public Overloads Sub Add(ByRef IVx As selreLio.EDI_IL120) Implements selreLio.EDI_IL120col.Add

            _realObject.Add(DirectCast(IVx, EDI_IL120).GetRealObject)

        End Sub

        ''' <summary>
        ''' Removes by position through the inner list's RemoveAt, so the index follows that list's
        ''' own numbering and range checks.
        ''' </summary>
        Public Overloads Sub Remove(ByVal index As Integer) Implements selreLio.EDI_IL120col.Remove

            _realObject.RemoveAt(index)

        End Sub

        ''' <summary>
        ''' Reads the count live from the inner list, so it includes items added by .NET code as
        ''' well.
        ''' </summary>
        Public Function Count() As Integer Implements selreLio.EDI_IL120col.Count

            Return _realObject.Count

        End Function

        Public Overloads Sub Clear() Implements selreLio.EDI_IL120col.Clear

            _realObject.Clear()

        End Sub

        ''' <summary>
        ''' Hands the base class the inner list itself, so any work the base does on it changes the
        ''' same items that Add and Remove touch.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of Edifact.IL.EDI_IL120)
            Get
                Return _realObject
            End Get
        End Property

        ''' <summary>
        ''' Enumeration runs over the inner records directly and yields Edifact.IL.EDI_IL120 objects
        ''' rather than COM wrappers.
        ''' </summary>
        Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
            Get
                Return _realObject.GetEnumerator
            End Get
        End Property

        ''' <summary>
        ''' Default property, so VB clients can write col(i). Each call wraps the stored record in a
        ''' new EDI_IL120, so reading the same index twice gives two wrapper objects around the same
        ''' stored record.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As selreLio.EDI_IL120 Implements selreLio.EDI_IL120col.Item
            Get
                Return New EDI_IL120(_realObject.Item(Index))
            End Get
        End Property

        Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As Edifact.IL.EDI_IL120
            Get

                Throw New Exception("not implemented")

            End Get
        End Property

        ' ''' <summary>
        ' ''' Universalfunktion zur Bereitstellung neuer Funktionen
        ' ''' </summary>
        Public Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selreLio.EDI_IL120col.vntUniversal
            Dim vntResult As System.Object = Nothing

            ' No function numbers are handled, so every value falls through to the error below.
            Select Case vlngFunction

            End Select

            ' Raises VB error 5 with the number in the message. Str puts a leading space before
            ' non-negative numbers and LTrim removes it: for vlngFunction = 7, Str gives " 7" and
            ' the text ends in "Funktion 7!".
            Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

            Return vntResult
        End Function

        Public Function NewEnum() As Object Implements Global.selreLio.EDI_IL120col.NewEnum
            Return Nothing
        End Function

    End Class


End Namespace
