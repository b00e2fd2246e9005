Imports System.Configuration

''' <summary>
''' Where the tests find the stand-ins. Under the test host Mono's settings provider has no entry
''' assembly and reads no .config, so the tests set the plugins' URL settings as the stand-in bot's
''' .exe.config does.
''' </summary>
Friend Module StandIns
    Friend Const Services As String = "http://localhost:8087/stubs/"

    Friend Sub SetUrl(ByVal settingsType As String, ByVal name As String, ByVal url As String)
        Dim settings = CType(Type.GetType(settingsType).GetProperty("Default").GetValue(Nothing), ApplicationSettingsBase)
        settings(name) = url
    End Sub
End Module
