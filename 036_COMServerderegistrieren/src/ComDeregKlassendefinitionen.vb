''' <summary>
''' Wraps one type library registration under HKEY_CLASSES_ROOT\TypeLib, identified by GUID and
''' version, and reads its details from the registry each time they are asked for. File,
''' NameOfComponent and ToString each open the GUID\version key and read its default value, while
''' getTreeNode walks the whole GUID key recursively into a TreeNode tree for display. CollectionKey
''' combines GUID, File and version and is the key under which TypeLibEntryCol stores the entry.
''' IsSelected only holds state for the caller's filter.
''' </summary>
Public Class TypeLibEntry
    'Infos fr Register\lsoder TypeLib\
    Private sGUID As String
    Private sVersion As String

    'Zugehrigkeit zum Filter
    Private _collectionKey As String
    Private _isSelected As Boolean

    Public Sub New(ByVal GUID As String, ByVal Version As String)
        sGUID = GUID
        sVersion = Version
    End Sub

    Public Property GUID() As String
        Get
            Return sGUID
        End Get
        Set(ByVal value As String)
            sGUID = value
        End Set
    End Property

    Public Property Version() As String
        Get
            Return sVersion
        End Get
        Set(ByVal value As String)
            sVersion = value
        End Set
    End Property
    ''' <summary>
    ''' Relative to ClassesRoot and without the version; the members that need the version key
    ''' append "\" and Version themselves.
    ''' </summary>
    Public ReadOnly Property Path() As String
        Get
            Return "TypeLib\" & sGUID
        End Get
    End Property

    Public ReadOnly Property NameOfComponent() As String
        Get
            Dim regkey As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Path & "\" & Version)
            Return IIf(regkey.GetValue("") Is Nothing, "<no name>", regkey.GetValue(""))
        End Get
    End Property

    ''' <summary>
    ''' Built only once, on the first read while empty, so later registry changes do not alter it;
    ''' GUID "{A}", default value "X" and version "1.0" give "{A}::X::1.0". Setting it to an empty
    ''' string makes the next read rebuild it.
    ''' </summary>
    Public Property CollectionKey() As String
        Get
            If String.IsNullOrEmpty(_collectionKey) Then
                _collectionKey = String.Format("{0}::{1}::{2}", GUID, File, Version)
            End If
            Return _collectionKey
        End Get
        Set(ByVal value As String)
            _collectionKey = value
        End Set
    End Property
    Public ReadOnly Property File() As String
        Get
            Dim regkey As Microsoft.Win32.RegistryKey = _
                Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(Path & "\" & Version)
            ' A missing version key yields "", so CollectionKey then gets an empty middle part,
            ' such as "{A}::::1.0".
            If regkey IsNot Nothing Then
                Dim value As Object = regkey.GetValue("")
                ' The value is read into a local first so the key can be closed before returning.
                regkey.Close()
                Return value
            Else
                Return ""
            End If
        End Get
    End Property
    Public Property IsSelected() As Boolean
        Get
            Return _isSelected
        End Get
        Set(ByVal value As Boolean)
            _isSelected = value
        End Set
    End Property


    Public Function getTreeNode() As TreeNode
        Dim regkey As Microsoft.Win32.RegistryKey
        regkey = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey("TypeLib\" & sGUID)
        Return getTreeNodeRekursiv(regkey, sGUID)
    End Function
    ''' <summary>
    ''' Creates one node labelled tnName and one child per subkey, recursing so the tree mirrors the
    ''' full key hierarchy; the child labels carry the subkey's values.
    ''' </summary>
    Private Function getTreeNodeRekursiv(ByVal reg As Microsoft.Win32.RegistryKey, ByVal tnName As String) As TreeNode
        Dim regUNTER As Microsoft.Win32.RegistryKey
        Dim tnCOM As New TreeNode(tnName)
        Dim numValues As Integer
        Dim sSubKeyName As String
        Dim arrValueNames() As String
        'Erstellen des Registrytrees
        For Each sSubKeyName In reg.GetSubKeyNames
            regUNTER = reg.OpenSubKey(sSubKeyName)
            numValues = regUNTER.ValueCount
            arrValueNames = regUNTER.GetValueNames
            ' With no values the label is the bare subkey name. With one value it is "name =
            ' value", or "name [valuename] = value" if the value is named. With more values, every
            ' value but the last becomes a leaf sibling, and only the last value's label carries
            ' the subkey's own children.
            Select Case numValues
                Case 0
                    tnCOM.Nodes.Add(getTreeNodeRekursiv(regUNTER, sSubKeyName))
                Case 1
                    If arrValueNames(0) = "" Then
                        tnCOM.Nodes.Add(getTreeNodeRekursiv(regUNTER, sSubKeyName & " = " & regUNTER.GetValue("")))
                    Else
                        tnCOM.Nodes.Add(getTreeNodeRekursiv(regUNTER, sSubKeyName & " [" & arrValueNames(0) & "] = " & regUNTER.GetValue(arrValueNames(0))))
                    End If
                Case Else
                    Dim i As Integer
                    ' Stops one short of the last value, which is handled below together with the
                    ' recursion.
                    For i = 0 To numValues - 2
                        If arrValueNames(i) = "" Then
                            tnCOM.Nodes.Add(sSubKeyName & " [<no name>] = " & regUNTER.GetValue(arrValueNames(i)))
                        Else
                            tnCOM.Nodes.Add(sSubKeyName & " [" & arrValueNames(i) & "] = " & regUNTER.GetValue(arrValueNames(i)))
                        End If
                    Next i
                    If arrValueNames(numValues - 1) = "" Then
                        ' Example: subkey "win32" with an unnamed value and a value "a" gives the
                        ' leaf "win32 [<no name>] = …" and then "win32 [a] = …" holding win32's
                        ' subkeys.
                        tnCOM.Nodes.Add(getTreeNodeRekursiv(regUNTER, sSubKeyName & " [<no name>] = " & regUNTER.GetValue(arrValueNames(numValues - 1))))
                    Else
                        tnCOM.Nodes.Add(getTreeNodeRekursiv(regUNTER, sSubKeyName & " [" & arrValueNames(numValues - 1) & "] = " & regUNTER.GetValue(arrValueNames(numValues - 1))))

                    End If
            End Select
        Next
        Return tnCOM
    End Function
    ''' <summary>
    ''' Produces the display text "Name (Ver 1.0)", falling back to the GUID plus "&lt;no name&gt;"
    ''' when the key or its default value is absent.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim regkeyRoot As Microsoft.Win32.RegistryKey
        Dim sPath As String
        Dim sName As String = ""
        sPath = "TypeLib\" & sGUID & "\" & sVersion
        regkeyRoot = Microsoft.Win32.Registry.ClassesRoot.OpenSubKey(sPath)
        If regkeyRoot IsNot Nothing Then

            sName = regkeyRoot.GetValue("")
            regkeyRoot.Close()
        End If
        ' In VB a string compared to Nothing is also equal when empty, so an empty default value
        ' takes the fallback too.
        If sName = Nothing Then
            sName = sGUID & " <no name>"
        End If
        Return (sName & " (Ver " & sVersion & ")")
    End Function
End Class
''' <summary>
''' Entries are keyed by CollectionKey. Because KeyedCollection stores the key at Add, adding a
''' second entry with the same key throws ArgumentException.
''' </summary>
Public Class TypeLibEntryCol
    Inherits System.Collections.ObjectModel.KeyedCollection(Of String, TypeLibEntry)

    Public Sub Add(ByVal item As TypeLibEntry)
        MyBase.Add(item)
    End Sub

    Public Sub Clear()
        MyBase.Clear()
    End Sub
    Protected Overrides Function GetKeyForItem(ByVal item As TypeLibEntry) As String
        Return item.CollectionKey
    End Function
    Sub Exists(ByVal key As String)
        For Each item As TypeLibEntry In Me
            If item.CollectionKey = key Then
            End If
        Next
    End Sub
End Class
