Imports System.IO
Imports System.Reflection

''' <summary>050 OLUserDebugModeSwitcher: each run flips the user's debug flag and says the new state.</summary>
Public Class DebugModeSwitcherTests

    Private Shared Function Run() As String
        ' Main is found by reflection with static, public and non-public flags, so its access
        ' level does not matter; it is invoked with an empty argument array.
        Dim main = Assembly.Load("OLUserDebugModeSwitcher").GetType("OLUserDebugModeSwitcher.Program").GetMethod("Main", BindingFlags.Static Or BindingFlags.NonPublic Or BindingFlags.Public)
        Dim previous = Console.Out
        Using output As New StringWriter()
            Console.SetOut(output)
            Try
                main.Invoke(Nothing, New Object() {New String() {}})
            Finally
                ' Restored in Finally so an exception from Main cannot leave later output going to
                ' the writer that the Using block disposes.
                Console.SetOut(previous)
            End Try
            Return output.ToString().Trim()
        End Using
    End Function

    <Fact>
    Public Sub TwoRunsFlipTheFlag()
        ' A new folder per test means no user.ini exists yet, so the first Run is expected to
        ' switch the flag on and the second to switch it off again.
        Environment.SetEnvironmentVariable("SAGEDE_USERCONFIG", Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N"), "user.ini"))
        Assert.Equal("Debug mode is on", Run())
        Assert.True(Sagede.Settings.OfficeLine.ConfigurationService.CommonSettings.IsDebugMode)
        Assert.Equal("Debug mode is off", Run())
        Assert.False(Sagede.Settings.OfficeLine.ConfigurationService.CommonSettings.IsDebugMode)
    End Sub

End Class
