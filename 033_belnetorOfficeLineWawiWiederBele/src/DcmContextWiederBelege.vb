' Holds the data handed to handlers of a document operation: a new Beleg, the Beleg it came from,
' a job id and whether cancelling is allowed. All four are fixed in the constructor and exposed
' read-only, so Errors and Cancel are the only state a handler can change.
Imports Sagede.OfficeLine.Engine

Public Class DcmContextWiederBelege : Inherits DcmContextEngine

	Private _errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
	Private ReadOnly _supportsCancel As Boolean
	Private _cancel As Boolean
	Private ReadOnly _neuerBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
	Private ReadOnly _quellBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
	Private ReadOnly _jobId As Integer

	''' <summary>
	''' Both documents are required and are checked before any field is set, so a failed
	''' construction leaves no partial object.
	''' </summary>
	Public Sub New(neuerBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg, quellBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg, jobId As Integer, supportsCancel As Boolean)
		If neuerBeleg Is Nothing Then Throw New ArgumentNullException("neuerBeleg")
		If quellBeleg Is Nothing Then Throw New ArgumentNullException("quellBeleg")

		_neuerBeleg = neuerBeleg
		_quellBeleg = quellBeleg
		_jobId = jobId
		_supportsCancel = supportsCancel
	End Sub

	Public Property Errors As Sagede.OfficeLine.Shared.ApplicationStateInfo
		Get
			' Created lazily, so the getter never returns Nothing, even after the setter has been
			' given Nothing.
			If _errors Is Nothing Then _errors = New Sagede.OfficeLine.Shared.ApplicationStateInfo
			Return _errors
		End Get
		Set(value As Sagede.OfficeLine.Shared.ApplicationStateInfo)
			_errors = value
		End Set
	End Property

	Public Property Cancel As Boolean
		Get
			Return _cancel
		End Get
		Set(value As Boolean)
			' Any write throws when the context was built without cancel support, even writing
			' False; reading is always allowed and then stays False.
			If Not _supportsCancel Then Throw New NotSupportedException("'Cancel' wird nicht unterstützt.")
			_cancel = value
		End Set
	End Property

	Public ReadOnly Property NeuerBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
		Get
			Return _neuerBeleg
		End Get
	End Property

	Public ReadOnly Property QuellBeleg As Sagede.OfficeLine.Wawi.BelegEngine.Beleg
		Get
			Return _quellBeleg
		End Get
	End Property

	Public ReadOnly Property JobId As Integer
		Get
			Return _jobId
		End Get
	End Property

	Public ReadOnly Property SupportsCancel As Boolean
		Get
			Return _supportsCancel
		End Get
	End Property


End Class
