''' <summary>
''' Runs RDStartup.Main end to end once per test and checks which windows opened, what reached the
''' trace file and whether a connection is left. Start writes the three app settings into the exe
''' configuration, points RD_SERVER at a temporary server file and logs off. It then calls Main with
''' an Idle handler that records and closes every open form, so each message loop returns. Start
''' must reset the configuration, environment variable and shared connection itself, because these
''' persist from one test to the next.
''' </summary>
Public Class RDStartupTests
    ''' <summary>
    ''' Base server file, split on the first '=' by the connection stub; CTOAndGuiAttached=X is what
    ''' makes CheckCTOAndGuiAttached return True.
    ''' </summary>
    Private Const mcServer As String = "BWSystem=TST" & vbLf & "ServerVersion=7500" & vbLf & "CTOAndGuiAttached=X"
    Private ReadOnly mTitles As New List(Of String)

    ''' <summary>
    ''' Sets the three keys and RD_SERVER (a file holding iServer; none when Nothing), runs Main and
    ''' records the title of each window that opens, closing it.
    ''' </summary>
    Private Sub Start(ByVal iServer As String, Optional ByVal iOffline As Boolean = False, Optional ByVal iAnalyzer As Boolean = False)
        Dim lConfig = ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.None)
        ' The saved file outlives each test, so earlier keys are cleared before the new ones are
        ' added.
        lConfig.AppSettings.Settings.Clear()
        lConfig.AppSettings.Settings.Add("Analyzer", iAnalyzer.ToString)
        lConfig.AppSettings.Settings.Add("Splashscreen", "True")
        lConfig.AppSettings.Settings.Add("Offline", iOffline.ToString)
        lConfig.Save()
        ' Mono's RefreshSection does nothing: the cached configuration is dropped so that the saved keys are read.
        Dim lSystem = GetType(ConfigurationManager).GetField("configSystem", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
        ' Uses the runtime's private field names; where they are absent, GetField returns Nothing
        ' and this line throws.
        lSystem.GetType.GetField("cfg", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(lSystem, Nothing)
        Dim lFile = IO.Path.GetTempFileName
        IO.File.WriteAllText(lFile, iServer)
        ' With iServer Nothing, the variable is removed, so LogOn's File.Exists(Nothing) gives
        ' False and no connection is made.
        Environment.SetEnvironmentVariable("RD_SERVER", If(iServer Is Nothing, Nothing, lFile))
        ' SAPConnection is shared, so a connection left by an earlier test would otherwise carry
        ' over.
        CommunicationFactory.LogOff()
        ' Removed afterwards because Idle handlers stay attached to the thread and would fire in
        ' later tests.
        AddHandler Application.Idle, AddressOf CloseWindows
        RDStartup.Main()
        RemoveHandler Application.Idle, AddressOf CloseWindows
    End Sub

    Private Sub CloseWindows(ByVal iSender As Object, ByVal iE As EventArgs)
        ' ToList copies the collection first, because closing a form removes it from OpenForms
        ' during the loop.
        For Each lForm In Application.OpenForms.Cast(Of Form).ToList
            mTitles.Add(lForm.Text)
            lForm.Close()
        Next
    End Sub

    <Fact>
    Public Sub OnlineStartOpensDesignerOnSystem()
        Start(mcServer)
        ' ReportName is unset, so the title is "Report Designer " & Nothing & " - " & "TST", with
        ' two spaces.
        Assert.Contains("Report Designer  - TST", mTitles)
        Dim lTrace = IO.File.ReadAllText(BExTrace.GetTraceFileName)
        Assert.Contains("Report Designer Start", lTrace)
        Assert.Contains("Connected. System: TST", lTrace)
    End Sub

    <Fact>
    Public Sub RefusedToolIsToldAndLoggedOff()
        ' IsBExSupported splits BExSupported on commas, so only the tool BEXAN counts as
        ' supported.
        Start(mcServer & vbLf & "BEX_APPS_ACCESS=X" & vbLf & "BExSupported=BEXAN")
        ' Only one window is expected, with this title, and no designer window.
        Assert.Equal({"comsapbietReportDesignerRDStarte"}, mTitles)
        Assert.False(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub OldServerIsRefusedWithItsVersion()
        ' There is no BWSystem key, so the designer title would lack a system name, but a window
        ' with an empty title is expected instead.
        Start("ServerVersion=6000" & vbLf & "CTOAndGuiAttached=X")
        Assert.Equal({""}, mTitles)
        ' Log.Push writes the text verbatim, so the CrLf between the two lines reaches the trace.
        Assert.Contains("BW Server version: 6000" & vbCrLf & "You need to connect to a BW system 7.x or higher", IO.File.ReadAllText(BExTrace.GetTraceFileName))
    End Sub

    <Theory, InlineData(Nothing), InlineData("BWSystem=TST")>
    Public Sub NoDesignerWithoutLogonOrFrontEnd(ByVal iServer As String)
        ' Nothing gives no connection at all; "BWSystem=TST" connects but lacks CTOAndGuiAttached,
        ' so the check reads "" and fails. No window is expected in either case.
        Start(iServer)
        Assert.Empty(mTitles)
    End Sub

    <Fact>
    Public Sub OfflineOpensDesignerWithoutLogon()
        Start(mcServer, iOffline:=True)
        ' Run(True) puts "offline" in place of BWSystem.
        Assert.Contains("Report Designer  - offline", mTitles)
        Assert.False(CommunicationFactory.Connected)
    End Sub

    <Fact>
    Public Sub AnalyzerOpensFixedReport()
        Start(mcServer, iAnalyzer:=True)
        ' Analyzer mode is expected to set ReportName to KM_TWOCHARTS before Run.
        Assert.Contains("Report Designer KM_TWOCHARTS - TST", mTitles)
    End Sub
End Class
