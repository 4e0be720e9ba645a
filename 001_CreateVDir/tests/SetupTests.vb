Imports System.Diagnostics
Imports System.Text.RegularExpressions

''' <summary>Each test works the wizard in a program of its own (Driver), in a fresh copy of stubs/sample.</summary>
Public Class SetupTests

    ''' <summary>
    ''' Three folders up from the test binaries; the sample folder and the extra PATH entry are both
    ''' resolved from here.
    ''' </summary>
    Private Shared ReadOnly Top As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../.."))
    ''' <summary>
    ''' A new GUID per instance, and xUnit builds a new instance for each test, so every test copies
    ''' the sample into a folder no other test touches.
    ''' </summary>
    Private ReadOnly m_strDir As String = Path.Combine(Path.GetTempPath(), "setup-" & Guid.NewGuid().ToString("N"))

    Public Sub New()
        My.Computer.FileSystem.CopyDirectory(Path.Combine(Top, "stubs/sample"), m_strDir)
    End Sub

    Private Function RunSetup(ByVal ParamArray args() As String) As String
        ' Runs the driver under mono with every argument quoted, so an empty user or password
        ' still arrives as its own argument: ("Cancel", "", "") gives "Cancel" "" "".
        Dim info As New ProcessStartInfo("mono", """" & Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "CreateVDir.Tests.exe") & """ """ & String.Join(""" """, args) & """")
        info.WorkingDirectory = m_strDir
        info.UseShellExecute = False
        info.RedirectStandardOutput = True
        ' These three settings send registry, metabase and repository writes into the test's copy
        ' rather than a shared place.
        info.EnvironmentVariables("REGISTRY_ROOT") = m_strDir & "/registry"
        info.EnvironmentVariables("IIS_METABASE") = m_strDir & "/metabase"
        info.EnvironmentVariables("CMS_REPOSITORY") = m_strDir & "/served.xml"
        ' The colon separator is the Unix one; programs in the stubs folder are found before any
        ' of the same name later on PATH.
        info.EnvironmentVariables("PATH") = Top & "/stubs:" & Environment.GetEnvironmentVariable("PATH")
        Using p As Process = Process.Start(info)
            ' Output is read to the end before waiting, so a full pipe can't leave both processes
            ' stuck.
            Dim strOutput As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Assert.Equal(0, p.ExitCode)
            Return strOutput
        End Using
    End Function

    Private Function ReadFile(ByVal strFile As String) As String
        Return File.ReadAllText(Path.Combine(m_strDir, strFile))
    End Function

    <Fact>
    Public Sub StartInstallsThePackageAndLogsEachStepWithTheDate()
        RunSetup("Cancel", "", "")
        ' The log must open with the trigger line, a dash run, two spaces and a date, with the
        ' completion line and its date following later.
        Assert.Matches("^Triggering MSI Installation -+  \d+/\d+/\d{4} [\s\S]*\nMSI completed -+  \d+/\d+/\d{4} ", ReadFile("SetupInstall.log"))
        Assert.True(Directory.Exists(m_strDir & "/registry/HKLM/SOFTWARE/NCompass/SampleData/WoodgroveInternational"))
        Assert.True(File.Exists(m_strDir & "/wwwroot/WoodgroveInternational/WoodgroveInternational.sdo"))
    End Sub

    <Fact>
    Public Sub MissingPackageEndsSetupAfterLogging()
        File.Delete(m_strDir & "/WoodgroveInternational.msi")
        ' An empty result means the driver reached none of its writes, not even the bare FORMS
        ' line.
        Assert.Equal("", RunSetup("OK", "admin", "secret"))
        Assert.StartsWith("Triggering MSI Installation", ReadFile("SetupInstall.log"))
        Assert.DoesNotContain("MSI completed", ReadFile("SetupInstall.log"))
        Assert.False(Directory.Exists(m_strDir & "/metabase/W3SVC/1/Root/WoodgroveInternational"))
    End Sub

    <Fact>
    Public Sub CancelAtTheImportQuestionClosesSetupAndKeepsTheVirtualDirectories()
        ' Cancelling the import question disposes Setup, so the driver prints FORMS with no names
        ' and returns.
        Assert.Equal("MESSAGE: Would you like to import the WoodgroveInternational data?" & vbLf & "FORMS:" & vbLf, RunSetup("Cancel", "", ""))
        Assert.Equal(m_strDir & "/cms", ReadFile("metabase/W3SVC/1/Root/WoodgroveInternational/CMS/Path"))
        ' The mixed separators are expected exactly as stored.
        Assert.Equal(m_strDir & "/wwwroot\WoodgroveInternational", ReadFile("metabase/W3SVC/1/Root/WoodgroveInternational/Path"))
    End Sub

    <Fact>
    Public Sub SecondRunMeetsTheExistingDirectoryAndGoesOn()
        RunSetup("Cancel", "", "")
        ' The same folder is reused, so this run meets the directories left by the first.
        Assert.Contains("Would you like to import", RunSetup("Cancel", "", ""))
    End Sub

    <Fact>
    Public Sub EmptyPasswordIsRefused()
        Dim strOutput As String = RunSetup("OK", "admin", "")
        Assert.Contains("MESSAGE: Could not authenticate the user credentials.", strOutput)
        Assert.Contains("FORMS: Setup" & vbLf, strOutput)
        ' Refused credentials must leave the repository file uncreated.
        Assert.False(File.Exists(m_strDir & "/served.xml"))
    End Sub

    <Fact>
    Public Sub GoodCredentialsImportThePackageAndShowTheSuccessWindow()
        Assert.Contains("FORMS: InstallationSucceded" & vbLf, RunSetup("OK", "admin", "secret"))
        Assert.Contains("<channel name=""Products"" displayName=""Our Products"">", ReadFile("served.xml"))
    End Sub

    <Fact>
    Public Sub MissingImportPackageIsLoggedAndTheFormStays()
        ' A package holding only the registry key line gives no .sdo file, so the import fails.
        File.WriteAllText(m_strDir & "/WoodgroveInternational.msi", "key HKLM\SOFTWARE\NCompass\SampleData\WoodgroveInternational" & vbLf)
        Assert.Contains("FORMS: Setup" & vbLf, RunSetup("OK", "admin", "secret"))
        Assert.Matches("\nImport Error - .*WoodgroveInternational.sdo", ReadFile("SetupInstall.log"))
        Assert.Contains(vbLf & "Import Error at - ", ReadFile("SetupInstall.log"))
    End Sub

    <Fact>
    Public Sub CancelClosesSetup()
        ' The empty password is refused first; Cancel on Setup then disposes it.
        Assert.EndsWith("ALIVE True" & vbLf, RunSetup("OK", "admin", "", "Cancel"))
    End Sub

    <Fact>
    Public Sub FinishOnTheSuccessWindowEndsTheProgram()
        ' FORMS must be the last line, so the program ends before printing ALIVE.
        Assert.EndsWith("FORMS: InstallationSucceded" & vbLf, RunSetup("OK", "admin", "secret", "Finish"))
    End Sub

End Class
