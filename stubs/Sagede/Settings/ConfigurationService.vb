' Stand-in for the ERP host SDK's user settings (Sagede.Settings.OfficeLine.ConfigurationService):
' per-user values by section and key, kept in an INI-style file of the user:
'   environment variable SAGEDE_USERCONFIG if set, else
'   <ApplicationData>/Sagede/OfficeLine/user.ini (on Linux ~/.config/Sagede/OfficeLine/user.ini).
Imports System.IO

Namespace Sagede.Settings.OfficeLine.ConfigurationService

    Public NotInheritable Class CommonSettings

        ''' <summary>True when the user's Options/Debug value is set and not 0.</summary>
        Public Shared ReadOnly Property IsDebugMode As Boolean
            Get
                Dim value = ConfigurationAccess.CurrentUserConfig.GetValue("Options", "Debug")
                Dim number As Integer
                Return Integer.TryParse(value, number) AndAlso number <> 0
            End Get
        End Property

    End Class

    Public NotInheritable Class ConfigurationAccess

        Public Shared ReadOnly Property CurrentUserConfig As New UserConfig()

    End Class

    Public Class UserConfig

        Public ReadOnly Property FilePath As String
            Get
                Dim path = Environment.GetEnvironmentVariable("SAGEDE_USERCONFIG")
                If String.IsNullOrEmpty(path) Then
                    path = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Sagede", "OfficeLine", "user.ini")
                End If
                Return path
            End Get
        End Property

        ''' <summary>The lines of the file as (section, key, value); sections in [brackets].</summary>
        Private Function ReadEntries() As List(Of String())
            Dim entries As New List(Of String())
            If Not File.Exists(FilePath) Then Return entries
            Dim section = String.Empty
            For Each line In File.ReadAllLines(FilePath)
                Dim text = line.Trim()
                If text.StartsWith("[") AndAlso text.EndsWith("]") Then
                    section = text.Substring(1, text.Length - 2)
                ElseIf text.Contains("=") Then
                    Dim at = text.IndexOf("="c)
                    entries.Add(New String() {section, text.Substring(0, at).Trim(), text.Substring(at + 1).Trim()})
                End If
            Next
            Return entries
        End Function

        ''' <summary>The stored value, or Nothing.</summary>
        Public Function GetValue(section As String, key As String) As String
            Dim entry = ReadEntries().LastOrDefault(Function(e) String.Equals(e(0), section, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(e(1), key, StringComparison.OrdinalIgnoreCase))
            Return If(entry Is Nothing, Nothing, entry(2))
        End Function

        Public Sub SetValue(section As String, key As String, value As Object)
            Dim entries = ReadEntries()
            entries.RemoveAll(Function(e) String.Equals(e(0), section, StringComparison.OrdinalIgnoreCase) AndAlso String.Equals(e(1), key, StringComparison.OrdinalIgnoreCase))
            entries.Add(New String() {section, key, Convert.ToString(value, Globalization.CultureInfo.InvariantCulture)})
            Dim lines As New List(Of String)
            For Each group In entries.GroupBy(Function(e) e(0), StringComparer.OrdinalIgnoreCase)
                lines.Add("[" & group.Key & "]")
                lines.AddRange(group.Select(Function(e) e(1) & "=" & e(2)))
            Next
            Directory.CreateDirectory(Path.GetDirectoryName(FilePath))
            File.WriteAllLines(FilePath, lines)
        End Sub

    End Class

End Namespace
