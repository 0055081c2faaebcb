' Makes the EDI_Best120 record and a list of such records available to COM clients as thin
' wrappers over the .NET objects of the Bestellung namespace. The record wrapper forwards each
' string and integer property to the inner object in _realObject, adding no checks, defaults or
' formatting; the one name that differs between the two sides is BE_AdressNr, which maps to
' BE_AdressNummer. The list wrapper stores inner records, unwrapping on Add through GetRealObject
' and rewrapping on Item, and lends its inner list to the VBCollectionBase base class. Because Add
' stores the inner record by reference, properties set on a wrapper after Add still show up in the
' list.
Imports System.Runtime.InteropServices
Imports belnetor.OfficeLine.Wawi.Edifact.Bestellung

Namespace belnetor.OfficeLine.Wawi.Edifact.Bestellung.Interop

	<ProgId("selviMex.EDI_Best120")> _
	<ComDefaultInterface(GetType(selviMex._EDI_Best120))> _
	<Guid("e075fec2-e5f4-4634-abac-153b1ee87033")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best120
        Implements selviMex.EDI_Best120

        ''' <summary>
        ''' The only state: every property and method reads or writes through this reference, which
        ''' only the constructors assign.
        ''' </summary>
        Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120


        ''' <summary>
        ''' Wraps an existing inner record without copying it; EDI_Best120col.Item uses this to hand
        ''' out list entries, so writes through such a wrapper change the entry in the list.
        ''' </summary>
        Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120)

            _realObject = realObject
        End Sub
        ' A creatable COM class must have a Public Sub New() 
        ' With no parameters. Otherwise, the class will not be 
        ' registered in the COM registry and cannot be created 
        ' via CreateObject.
        Public Sub New()
            ' Starts with a fresh inner record, so a wrapper made by CreateObject is independent
            ' of any list until it is added.
            _realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120
        End Sub
        ''' <summary>
        ''' Used by EDI_Best120col.Add to unwrap its argument; the caller gets the live inner
        ''' record, not a snapshot.
        ''' </summary>
        Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120
            Return _realObject
        End Function
        Sub Clear() Implements selviMex.EDI_Best120.Clear
            _realObject.Clear()

        End Sub


        ''' <summary>
        ''' The string properties below forward values unchanged in both directions, Nothing and
        ''' empty strings included; the wrapper applies no length limit or code check.
        ''' </summary>
        Property BE_ADRCode() As String Implements selviMex.EDI_Best120.BE_ADRCode
            Get
                Return _realObject.BE_ADRCode
            End Get
            Set(ByVal Value As String)
                _realObject.BE_ADRCode = Value
            End Set
        End Property

        Property BE_ILN() As String Implements selviMex.EDI_Best120.BE_ILN
            Get
                Return _realObject.BE_ILN
            End Get
            Set(ByVal Value As String)
                _realObject.BE_ILN = Value
            End Set
        End Property


        ''' <summary>
        ''' BE_Name1 to BE_Name3 are separate fields; the wrapper neither joins nor shifts them, so
        ''' an empty BE_Name2 stays empty even when BE_Name3 is set.
        ''' </summary>
        Property BE_Name1() As String Implements selviMex.EDI_Best120.BE_Name1
            Get
                Return _realObject.BE_Name1
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Name1 = Value
            End Set
        End Property

        Property BE_Name2() As String Implements selviMex.EDI_Best120.BE_Name2
            Get
                Return _realObject.BE_Name2
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Name2 = Value
            End Set
        End Property

        Property BE_Name3() As String Implements selviMex.EDI_Best120.BE_Name3
            Get
                Return _realObject.BE_Name3
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Name3 = Value
            End Set
        End Property

        ''' <summary>
        ''' The three BE_Strasse lines behave like the name lines: each is stored on its own, with
        ''' no reordering.
        ''' </summary>
        Property BE_Strasse1() As String Implements selviMex.EDI_Best120.BE_Strasse1
            Get
                Return _realObject.BE_Strasse1
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Strasse1 = Value
            End Set
        End Property

        Property BE_Strasse2() As String Implements selviMex.EDI_Best120.BE_Strasse2
            Get
                Return _realObject.BE_Strasse2
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Strasse2 = Value
            End Set
        End Property

        Property BE_Strasse3() As String Implements selviMex.EDI_Best120.BE_Strasse3
            Get
                Return _realObject.BE_Strasse3
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Strasse3 = Value
            End Set
        End Property


        Property BE_Plz() As String Implements selviMex.EDI_Best120.BE_Plz
            Get
                Return _realObject.BE_Plz
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Plz = Value
            End Set
        End Property

        Property BE_Ort() As String Implements selviMex.EDI_Best120.BE_Ort
            Get
                Return _realObject.BE_Ort
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Ort = Value
            End Set
        End Property

        Property BE_Region() As String Implements selviMex.EDI_Best120.BE_Region
            Get
                Return _realObject.BE_Region
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Region = Value
            End Set
        End Property

        Property BE_Land() As String Implements selviMex.EDI_Best120.BE_Land
            Get
                Return _realObject.BE_Land
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Land = Value
            End Set
        End Property
	
		Property BE_Abteilung() As String  Implements selviMex.EDI_Best120.BE_Abteilung
            Get
                Return _realObject.BE_Abteilung
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Abteilung = Value
            End Set
        End Property

        Property BE_Bearbeiter() As String Implements selviMex.EDI_Best120.BE_Bearbeiter
            Get
                Return _realObject.BE_Bearbeiter
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Bearbeiter = Value
            End Set
        End Property
	
		Property BE_API() As String Implements selviMex.EDI_Best120.BE_API
            Get
                Return _realObject.BE_API
            End Get

            Set(ByVal Value As String)
                _realObject.BE_API = Value
            End Set
        End Property
	

		''' <summary>
		''' BE_KauferNR, BE_RGempfNR and BE_WarenempfNR are independent strings; the wrapper does
		''' not copy one into another when one is left empty.
		''' </summary>
		Property BE_KauferNR() As String Implements selviMex.EDI_Best120.BE_KauferNR 
            Get
                Return _realObject.BE_KauferNR
            End Get
            Set(ByVal Value As String)
                _realObject.BE_KauferNR = Value
            End Set
        End Property
	

        Property BE_RGempfNR() As String  Implements selviMex.EDI_Best120.BE_RGempfNR
             Get
                Return _realObject.BE_RGempfNR
            End Get
            Set(ByVal Value As String)
                _realObject.BE_RGempfNR = Value
            End Set
        End Property

	
		Property BE_WarenempfNR() As String Implements selviMex.EDI_Best120.BE_WarenempfNR
            Get
                Return _realObject.BE_WarenempfNR
            End Get
            Set(ByVal Value As String)
                _realObject.BE_WarenempfNR = Value
            End Set
        End Property
	
		''' <summary>
		''' Kept as a string, so no range or format is checked on this side.
		''' </summary>
		Property BE_Lieferwoche() As String  Implements selviMex.EDI_Best120.BE_Lieferwoche
            Get
                Return _realObject.BE_Lieferwoche
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Lieferwoche = Value
            End Set
        End Property

        Property BE_Kopftext() As String Implements selviMex.EDI_Best120.BE_Kopftext
            Get
                Return _realObject.BE_Kopftext
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Kopftext = Value
            End Set
        End Property

		Property BE_Fusstext() As String  Implements selviMex.EDI_Best120.BE_Fusstext
            Get
                Return _realObject.BE_Fusstext
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Fusstext = Value
            End Set
        End Property

		''' <summary>
		''' Like BE_Kopftext and BE_Fusstext, the memo is passed as one string with no trimming, so
		''' line breaks inside it reach the inner record as written.
		''' </summary>
		Property BE_Memo() As String Implements selviMex.EDI_Best120.BE_Memo
            Get
                Return _realObject.BE_Memo
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Memo = Value
            End Set
        End Property

		Property BE_Referenzzeichen() As String Implements selviMex.EDI_Best120.BE_Referenzzeichen
            Get
                Return _realObject.BE_Referenzzeichen
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Referenzzeichen = Value
            End Set
        End Property


		Property BE_LiefNR() As  String Implements selviMex.EDI_Best120.BE_LiefNR
		    Get
                Return _realObject.BE_LiefNR
            End Get
            Set(ByVal Value As String)
                _realObject.BE_LiefNR = Value
            End Set
     	End Property

		''' <summary>
		''' This is the only property whose COM name differs from the inner one: BE_AdressNr reads
		''' and writes BE_AdressNummer. As an Integer it spans -2147483648 to 2147483647.
		''' </summary>
		Property BE_AdressNr() As Integer  Implements selviMex.EDI_Best120.BE_AdressNr
		    Get
                Return _realObject.BE_AdressNummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.BE_AdressNummer = Value
            End Set
		End Property
	
		''' <summary>
		''' The error number is a plain stored Integer here; this wrapper never sets it itself, so
		''' any value seen comes from the inner record or from a caller.
		''' </summary>
		Property BE_Fehlernummer() As Integer Implements selviMex.EDI_Best120.BE_Fehlernummer
            Get
                Return _realObject.BE_Fehlernummer
            End Get
            Set(ByVal Value As Integer)
                _realObject.BE_Fehlernummer = Value
            End Set
        End Property

		''' <summary>
		''' VB matches names without regard to case, so BE_FehlerText here implements the interface
		''' member BE_Fehlertext.
		''' </summary>
		Property BE_FehlerText() As String Implements selviMex.EDI_Best120.BE_Fehlertext
            Get
                Return _realObject.BE_FehlerText
            End Get
            Set(ByVal Value As String)
                _realObject.BE_FehlerText = Value
            End Set
        End Property

	    Property BE_Telefon() As String Implements selviMex.EDI_Best120.BE_Telefon
            Get
                Return _realObject.BE_Telefon
            End Get
            Set(ByVal Value As String)
                _realObject.BE_Telefon = Value
            End Set
        End Property
	    Property BE_EMAIL() As String Implements selviMex.EDI_Best120.BE_EMAIL
            Get
                Return _realObject.BE_EMAIL
            End Get
            Set(ByVal Value As String)
                _realObject.BE_EMAIL = Value
            End Set
        End Property

		''' <summary>
		''' A new Interop90 collection wrapper is built on every read, sharing the inner entries;
		''' Nothing inside yields Nothing outside.
		''' </summary>
		Property UserProperties() As OLSysIInterop90.UserPropertyCollection Implements selviMex.EDI_Best120.UserProperties
		    Get
			    If _realObject.UserProperties			Is	Nothing	Then	Return	Nothing
			    Return	New	Sagede.OfficeLine.Interop90.UserPropertyCollection(_realObject.UserProperties)
		    End Get
		    Set(ByVal value As OLSysIInterop90.UserPropertyCollection)
			    If value Is Nothing Then
				    _realObject.UserProperties	=	Nothing
			    Else
				    ' Only the Sagede.OfficeLine.Interop90.UserPropertyCollection class can be
				    ' unwrapped; another interface implementation fails the CType with
				    ' InvalidCastException, while Nothing is handled above by clearing the inner
				    ' reference.
				    _realObject.UserProperties	=	CType(value,	Sagede.OfficeLine.Interop90.UserPropertyCollection).GetRealObject
			    End If
		    End Set
		End Property
		''' <summary>
		''' Names reach the inner record unchanged on reads; on writes COMInteropHelper.HandleString
		''' receives the name first, and then the value is stored under it.
		''' </summary>
		Public Property UserDefinedProperty(ByVal name As String) As Object Implements selviMex.EDI_Best120.UserDefinedProperty
		    Get
			    Return _realObject.UserDefinedProperty(name)
		    End Get
		    Set(ByVal value As Object)
			    Sagede.Core.Tools.COMInteropHelper.HandleString(name)
			    _realObject.UserDefinedProperty(name) = value
		    End Set
        End Property

	End Class

	''' <summary>
	''' COM list of EDI_Best120 wrappers; it holds inner records only, so items reached from the
	''' .NET side and from COM are the same objects.
	''' </summary>
	<ProgId("selviMex.EDI_BEST120col")> _
	<ComDefaultInterface(GetType(selviMex._EDI_BEST120col))> _
	<Guid("d91ffd6d-9b06-4b88-b3d1-d256b7379661")> _
	<ClassInterface(ClassInterfaceType.None)> _
	Public Class EDI_Best120col
		Inherits Sagede.OfficeLine.Interop90.VBCollectionBase(Of EDI_Best120, belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120)
		Implements selviMex.EDI_Best120col

		Dim _realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120col

		Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120col)
			_realObject = realObject
		End Sub
		Public Sub New()
			_realObject = New belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120col
		End Sub
		Public Function GetRealObject() As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120col
			Return _realObject
		End Function
		''' <summary>
		''' Adds the inner record of the given wrapper, not the wrapper itself; a foreign
		''' implementation of the interface raises InvalidCastException, and Nothing raises
		''' NullReferenceException at GetRealObject.
		''' </summary>
		Public Overloads Sub Add(ByRef IVx As selviMex.EDI_Best120) Implements selviMex.EDI_Best120col.Add
			_realObject.Add(CType(IVx, EDI_Best120).GetRealObject)
		End Sub

		''' <summary>
		''' Index numbering and range errors come from the inner RemoveAt, which receives the index
		''' as passed.
		''' </summary>
		Sub Remove(ByVal index As Integer) Implements selviMex.EDI_Best120col.Remove
			_realObject.RemoveAt(index)
		End Sub
		Function Count() As Integer Implements selviMex.EDI_Best120col.Count
			Return _realObject.Count()
		End Function
		Sub Clear() Implements selviMex.EDI_Best120col.Clear
			_realObject.Clear()
		End Sub

		''' <summary>
		''' The base class gets the inner list itself, so whatever it does acts on the same items as
		''' Add, Remove and Clear here.
		''' </summary>
		Protected Overrides ReadOnly Property GetRealList() As System.Collections.Generic.IList(Of belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120)
			Get
				Return _realObject
			End Get
		End Property

		Protected Overrides ReadOnly Property GetRealEnumerator() As System.Collections.IEnumerator
			Get
				Return _realObject.GetEnumerator
			End Get
		End Property
        ''' <summary>
        ''' A new EDI_Best120 is built around the stored record on each read; compare items by their
        ''' inner record, since two reads of one index give different wrappers.
        ''' </summary>
        Public ReadOnly Property Item(ByVal Index As Integer) As selviMex.EDI_Best120 Implements selviMex.EDI_Best120col.Item
            Get
                Return New EDI_Best120(_realObject(Index))
            End Get
        End Property

		Protected Overrides ReadOnly Property GetRealItem(ByVal key As String) As belnetor.OfficeLine.Wawi.Edifact.Bestellung.EDI_Best120
			Get
				Throw New Exception("not implemented")

			End Get
		End Property
		''' <summary>
		''' Every function code is rejected with VB error 5; for -3, Str gives "-3" with no leading
		''' space, so the message ends "Funktion -3!".
		''' </summary>
		Function vntUniversal(ByVal vlngFunction As Integer, ByRef rvntParams As System.Array) As Object Implements selviMex.EDI_Best120col.vntUniversal

			Select Case vlngFunction

				Case Else
					Err.Raise(5, "abaEDIFACT (vntUniversal)", "Nicht unterstützte Funktion " & LTrim(Str(vlngFunction)) & "!")

			End Select

		End Function
		' So kann man den Standardnamen nicht angeben:
		Function NewEnum() Implements selviMex.EDI_Best120col.NewEnum
			NewEnum = Nothing
		End Function

	End Class
End Namespace
