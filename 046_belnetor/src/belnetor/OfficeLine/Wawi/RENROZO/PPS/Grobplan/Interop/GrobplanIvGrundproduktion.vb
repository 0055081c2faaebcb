' Wraps one GrobplanIntervallGrundproduktion entity for COM clients and forwards each property to
' the object in _realObject. The quantity and stock values are mostly read-only here. Only
' BestandWochenanfang, Memo, Mindestbestand and ZugangFeinplan pass assignments through. The two
' Ap collections come back as new GrobplanIvGrundproduktionApCollection wrappers around the
' entity's collections. The interval values are read from the entity's Intervall object, which
' this class cannot replace.
Imports belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Entity.GrobplanGrundproduktion

Namespace belnetor.OfficeLine.Wawi.RENROZO.PPS.Grobplan.Interop

    ''' <summary>
    ''' Stellt eine Klasse zum Aufruf der belnetor.OfficeLine.Wawi.RENROZO.PPS.Entity.GrobplanGrundproduktion.GrobplanIntervallGrundproduktion
    ''' aus den COM-Anwendungen zur Verfügung.
    ''' </summary>
    <System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
    <System.Runtime.InteropServices.Guid("7540f363-e916-4e3c-bd73-20b6886b113c")> _
    <System.Runtime.InteropServices.ComDefaultInterface(GetType(selveZo._GrobplIvGrundprod))> _
    <System.Runtime.InteropServices.ProgId("selveZo.GrobplIvGrundprod")> _
    Public Class GrobplanIvGrundproduktion
        Implements selveZo.GrobplIvGrundprod

#Region "Mapping zum wirklichen Objekt"

        ''' <summary>
        ''' Entity behind every member. It is assigned only in the two constructors.
        ''' </summary>
        Private _realObject As GrobplanIntervallGrundproduktion

        Public Shadows Function GetRealObject() As GrobplanIntervallGrundproduktion
            Return _realObject
        End Function

        Public Sub New()
            ' Lets COM clients create the object by ProgId with a fresh entity of its own.
            _realObject = New GrobplanIntervallGrundproduktion()
        End Sub

        Public Sub New(ByVal realObject As GrobplanIntervallGrundproduktion)
            ' Shares the given entity, so values written here are seen by every other holder of
            ' it.
            _realObject = realObject
        End Sub

#End Region

        ''' <summary>
        ''' The COM name BestandWochenanfang reads and writes the entity's BestandIntervallanfang,
        ''' so the value follows the interval held by the entity, whatever its duration.
        ''' </summary>
        Public Shadows Property BestandWochenanfang() As Decimal Implements selveZo._GrobplIvGrundprod.BestandWochenanfang
            Get
                Return _realObject.BestandIntervallanfang
            End Get
            Set(ByVal value As Decimal)
                ' Passed through unchanged. Values such as GrundproduktionsmengeEmpfohlen are read
                ' fresh from the entity on each access, because nothing is cached here.
                _realObject.BestandIntervallanfang = value
            End Set
        End Property

        Public Shadows ReadOnly Property DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen() As Decimal Implements selveZo._GrobplIvGrundprod.DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen
            Get
                Return _realObject.DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen
            End Get
        End Property

        Public Shadows ReadOnly Property Dirty() As Boolean Implements selveZo._GrobplIvGrundprod.Dirty
            Get
                Return _realObject.Dirty
            End Get
        End Property

        Public Shadows ReadOnly Property GrobplanIvGrundproduktionApCollection() As selveZo.GrobplIvGrundprodApCol Implements selveZo._GrobplIvGrundprod.GrobplanIvGrundproduktionApCollection
            Get
                ' Each read builds a new wrapper around the entity's
                ' GrobplanIntervallGrundproduktionApCollection, so two reads return objects that
                ' are not equal under Is.
                Return New GrobplanIvGrundproduktionApCollection(_realObject.GrobplanIntervallGrundproduktionApCollection)
            End Get
        End Property

        Public Shadows ReadOnly Property GrobplanIvGrundproduktionApIndustrieCollection() As selveZo.GrobplIvGrundprodApCol Implements selveZo._GrobplIvGrundprod.GrobplanIvGrundproduktionApIndustrieCollection
            Get
                ' Uses the same wrapper class as the plain collection, but around the entity's
                ' GrobplanIntervallGrundproduktionApIndustrieCollection, so COM clients see both
                ' through one interface type.
                Return New GrobplanIvGrundproduktionApCollection(_realObject.GrobplanIntervallGrundproduktionApIndustrieCollection)
            End Get
        End Property


        Public Shadows ReadOnly Property Grundproduktionsmenge() As Decimal Implements selveZo._GrobplIvGrundprod.Grundproduktionsmenge
            Get
                Return _realObject.Grundproduktionsmenge
            End Get
        End Property

        Public Shadows ReadOnly Property GrundproduktionsmengeEmpfohlen() As Decimal Implements selveZo._GrobplIvGrundprod.GrundproduktionsmengeEmpfohlen
            Get
                Return _realObject.GrundproduktionsmengeEmpfohlen
            End Get
        End Property

        Public Shadows Property Memo() As String Implements selveZo._GrobplIvGrundprod.Memo
            Get
                Return _realObject.Memo
            End Get
            Set(ByVal value As String)
                _realObject.Memo = value
            End Set
        End Property

        Public Shadows ReadOnly Property Mengeneinheit() As String Implements selveZo._GrobplIvGrundprod.Mengeneinheit
            Get
                Return _realObject.Mengeneinheit
            End Get
        End Property

        Public Shadows ReadOnly Property MengeneinheitDezimalstellen() As Short Implements selveZo._GrobplIvGrundprod.MengeneinheitDezimalstellen
            Get
                ' Returned as Short to match the COM interface. It gives the number of decimal
                ' places of the unit named by Mengeneinheit.
                Return _realObject.MengeneinheitDezimalstellen
            End Get
        End Property

        Public Shadows Property Mindestbestand() As Decimal Implements selveZo._GrobplIvGrundprod.Mindestbestand
            Get
                Return _realObject.Mindestbestand
            End Get
            Set(ByVal value As Decimal)
                _realObject.Mindestbestand = value
            End Set
        End Property

        Public Shadows ReadOnly Property Produktionskapazitaet() As Decimal Implements selveZo._GrobplIvGrundprod.Produktionskapazitaet
            Get
                Return _realObject.Produktionskapazitaet
            End Get
        End Property

        Public Shadows ReadOnly Property ProduktionskapazitaetVerfuegbarMenge() As Decimal Implements selveZo._GrobplIvGrundprod.ProduktionskapazitaetVerfuegbarMenge
            Get
                Return _realObject.ProduktionskapazitaetVerfuegbarMenge
            End Get
        End Property

        Public Shadows Property ZugangFeinplan() As Decimal Implements selveZo._GrobplIvGrundprod.ZugangFeinplan
            Get
                Return _realObject.ZugangFeinplan
            End Get
            Set(ByVal value As Decimal)
                ' Passed to the entity as it is.
                ' DifferenzZugangFeinplanGrundproduktionsmengeEmpfohlen is read from the entity,
                ' so a difference computed there reflects this value on the next read.
                _realObject.ZugangFeinplan = value
            End Set
        End Property

        Public Overloads ReadOnly Property intervall() As System.DateTime Implements selveZo._GrobplIvGrundprod.intervall
            Get
                ' Read through the entity's Intervall object. intervallDauer and Kalenderwoche
                ' come from the same object, so the three values describe one interval.
                Return _realObject.Intervall.Intervall
            End Get
        End Property

        Public Overloads ReadOnly Property intervallDauer() As selveZo.GrobplanIntervallDauer Implements selveZo._GrobplIvGrundprod.intervallDauer
            Get
                Return _realObject.Intervall.IntervallDauer
            End Get
        End Property

        Public Overloads ReadOnly Property Kalenderwoche() As Integer Implements selveZo._GrobplIvGrundprod.Kalenderwoche
            Get
                Return _realObject.Intervall.Kalenderwoche
            End Get
        End Property

    End Class

End Namespace
