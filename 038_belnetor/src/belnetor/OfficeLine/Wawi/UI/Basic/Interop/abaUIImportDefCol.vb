Imports System.Runtime.InteropServices
Imports Sagede.Core.Tools
Imports belnetor.OfficeLine.Wawi.UI.Basic.BusinessLogic

Namespace belnetor.OfficeLine.Wawi.UI.Basic.Interop
    ''' <summary>
    ''' One column of an import definition: the field it fills and the file column (number or title).
    ''' </summary>
    <ProgId("drareLia.abaUIImportDefCol")>
    <ComDefaultInterface(GetType(drareLia._abaUIImportDefCol))>
    <Guid("019b4bb2-35a6-499c-bced-c14439b80304")>
    <ClassInterface(ClassInterfaceType.None)>
    Public Class abaUIImportDefCol
        Implements drareLia.abaUIImportDefCol

        ''' <summary>
        ''' Each property reads and writes straight through to this column object, so the wrapper
        ''' keeps no values of its own.
        ''' </summary>
        Private _realObject As UiImportDefinitionColumn

        ''' <summary>
        ''' COM creation through the ProgId needs this public parameterless constructor, which
        ''' starts with a new UiImportDefinitionColumn.
        ''' </summary>
        Public Sub New()
            _realObject = New UiImportDefinitionColumn
        End Sub

        ''' <summary>
        ''' Wraps a column that already exists in .NET code instead of creating one.
        ''' </summary>
        Public Sub New(ByVal realObject As UiImportDefinitionColumn)
            _realObject = realObject
        End Sub

        ''' <summary>
        ''' abaUIImportDefCols.Add calls this so that its list receives the wrapped column rather
        ''' than the wrapper.
        ''' </summary>
        Public Function GetRealObject() As UiImportDefinitionColumn
            Return _realObject
        End Function

        Property sFeld() As String Implements drareLia.abaUIImportDefCol.sFeld
            Get
                Return _realObject.Feld
            End Get
            Set(ByVal Value As String)
                ' Each String setter passes Value to COMInteropHelper.HandleString before storing
                ' it. lSpalte, an Integer, has no such step.
                Call COMInteropHelper.HandleString(Value)

                _realObject.Feld = Value
            End Set
        End Property

        ''' <summary>
        ''' There is no range check here, so whatever Integer arrives over COM reaches Spalte
        ''' unchanged.
        ''' </summary>
        Property lSpalte() As Integer Implements drareLia.abaUIImportDefCol.lSpalte
            Get
                Return _realObject.Spalte
            End Get
            Set(ByVal Value As Integer)
                _realObject.Spalte = Value
            End Set
        End Property

        Property sTitel() As String Implements drareLia.abaUIImportDefCol.sTitel
            Get
                Return _realObject.Titel
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Titel = Value
            End Set
        End Property

        Property sOptions() As String Implements drareLia.abaUIImportDefCol.sOptions
            Get
                Return _realObject.Options
            End Get
            Set(ByVal Value As String)
                Call COMInteropHelper.HandleString(Value)

                _realObject.Options = Value
            End Set
        End Property

    End Class
End Namespace
