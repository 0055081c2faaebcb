' Holds one registry key found during the reference search. The search code fills Key, GUID, Name,
' Id and IsSelected, and RegistrySubKeyCol files each object under its CollectionKey. Key holds a
' full path beginning with HKEY_CLASSES_ROOT\, which the deletion code in ConsoleAutoDel trims
' back to a path below that root before deleting it.
Imports Microsoft.Win32

Public Class RegistrySubKey

    Private sName As String 'Name des verwiesen Verzeichnisses
    Private sPath As String 'Pfad des Verzeichnisses (checktFile(pathGerman))
    Private sKey As String  'Key des Verzeichnisses HKEY_CLASSES_ROOT\
    Private sGUID As String 'GUID des Verzeichnisses
    Private _isSelected As Boolean
    Private _Id As Integer
    Private _collectionKey As String
    Private _RegKeyObject As RegistryKey

    Public Property Name() As String
        Get
            Return Me.sName
        End Get
        Set(ByVal value As String)
            sName = value
        End Set
    End Property

    Public Property Path() As String
        Get
            Return Me.sPath
        End Get
        Set(ByVal value As String)
            sPath = value
        End Set
    End Property

    Public Property Key() As String
        Get
            Return Me.sKey
        End Get
        Set(ByVal value As String)
            sKey = value
        End Set
    End Property

    Public Property GUID() As String
        Get
            Return Me.sGUID
        End Get
        Set(ByVal value As String)
            sGUID = value
        End Set
    End Property

    Public Property IsSelected() As Boolean
        Get
            Return Me._isSelected
        End Get
        Set(ByVal value As Boolean)
            Me._isSelected = value
        End Set
    End Property

    Public Property Id() As Integer
        Get
            Return Me._Id
        End Get
        Set(ByVal value As Integer)
            Me._Id = value
        End Set
    End Property

    ''' <summary>
    ''' Built on first read from Id, GUID and Path and then cached, so later changes to those three
    ''' no longer alter it. For Id 0, GUID "X" and no Path, it gives "0::X::". The collection reads
    ''' it when an item is added, so Id and GUID must be set before Add.
    ''' </summary>
    Public Property CollectionKey() As String
        Get
            If String.IsNullOrEmpty(Me._collectionKey) Then
                Me._collectionKey = String.Format("{0}::{1}::{2}", Me.Id, Me.GUID, Me.Path)
            End If
            Return Me._collectionKey
        End Get
        Set(ByVal value As String)
            Me._collectionKey = value
        End Set
    End Property

    Public Property RegkeyObject() As RegistryKey
        Get
            Return Me._RegKeyObject
        End Get
        Set(ByVal value As RegistryKey)
            Me._RegKeyObject = value
        End Set
    End Property
End Class
