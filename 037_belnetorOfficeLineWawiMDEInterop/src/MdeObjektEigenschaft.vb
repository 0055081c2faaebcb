Imports belnetor.OfficeLine.Wawi.MDE

''' <summary>
''' Implementiert eine Objekteigenschaft einer MDE Position.
''' </summary>
<System.Runtime.InteropServices.ProgId("belteBex.MdeObjektEigenschaft"), _
System.Runtime.InteropServices.ComDefaultInterface(GetType(belteBex._MdeObjektEigenschaft)), _
System.Runtime.InteropServices.Guid("ffc6ca61-b5f5-4c4d-8185-3a3d838cb666"), _
System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)> _
Public Class MdeObjektEigenschaft
    Implements belteBex.MdeObjektEigenschaft

#Region "Members"
    ''' <summary>
    ''' Every member is read-only, so the name and value of a property cannot be changed through
    ''' this class. All reads forward to the real object.
    ''' </summary>
    Private _realObject As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft

#End Region

#Region "Constructor"

    Public Sub New()

        MyBase.New()

        'Instanzieren Sie hier das Realobjekt
        _realObject = New belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft

    End Sub

    Public Sub New(ByVal realObject As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft)

        MyBase.new()

        'Wird dieser Konstruktor aufgerufen, liegt das Realobjekt bereits 
        'instanziert vor!
        _realObject = realObject

    End Sub

#End Region

#Region "MustOverrides"

    Public Function GetRealObject() As belnetor.OfficeLine.Wawi.MDE.MdeObjektEigenschaft Implements belteBex.MdeObjektEigenschaft.GetRealObject

        'RealObjekt zurückgeben
        Return Me._realObject

    End Function

    ''' <summary>
    ''' Liefert den Namen der Eigenschaft zurueck.
    ''' </summary>
    Public ReadOnly Property Eigenschaft() As String Implements belteBex.MdeObjektEigenschaft.Eigenschaft
        Get
            Return Me._realObject.Eigenschaft
        End Get
    End Property

    ''' <summary>
    ''' Enthaelt die Information welche Eigenschaften dem Anwender fuer diese erweiterte Belegposition zur 
    ''' entsprechenden Bearbeitung zur Verfuegung gestellt werden.
    ''' </summary>
    ''' <returns>Liste von Eigenschaften</returns>
    Public ReadOnly Property Eigenschaften() As belteBex.MdeObjektEigenschaften Implements belteBex.MdeObjektEigenschaft.Eigenschaften
        Get
            ' Unlike the other members, there is no Nothing check, so a new MdeObjektEigenschaften
            ' is always returned, even when the real object has no list.
            Return New MdeObjektEigenschaften(Me._realObject.Eigenschaften)
        End Get
    End Property
    ''' <summary>
    ''' Liefert den Wert der Eigenschaft in Klartext zurueck.
    ''' </summary>
    Public ReadOnly Property Wert() As String Implements belteBex.MdeObjektEigenschaft.Wert
        Get
            Return Me._realObject.Wert
        End Get
    End Property

#End Region

End Class
