' Starts the report designer application, either directly against a fixed report or through a
' logon, version check and splash-screen sequence. Main reads the application settings, opens
' tracing, logs on through CommunicationFactory and then creates and runs RDbReportDesigner. The
' shared splash flag is shared between Main and InitializedHandler, so whichever of them runs
' first hides the splash screen and the other skips it.
Imports System.Configuration
Imports System.Reflection

Imports com.sap.bi.et.Communication
Imports com.sap.bi.et.common
Imports com.sap.bi.et.common.appl
Imports com.sap.bi.et.common.BExControls
Imports com.sap.bi.et.common.fsh
Imports com.sap.bi.et.common.BExMsg


Public Class RDStartup


#Region "Members"

    ''' <summary>
    ''' Minimum server version; servers reporting a lower ServerVersion stop at an error message
    ''' instead of opening the designer.
    ''' </summary>
    Private Const mcApolloBeta As String = "7000"
    ''' <summary>
    ''' Declared WithEvents so that InitializedHandler is attached to each instance assigned here.
    ''' </summary>
    Private Shared WithEvents mReportDesigner As RDbReportDesigner


    ''' <summary>
    ''' Defaults to True. It is overridden by the "Splashscreen" setting and cleared once the splash
    ''' screen has been hidden.
    ''' </summary>
    Private Shared mShowSplashScreen As Boolean = True
    Private Shared mOfflinemode As Boolean = False

#End Region


    ' The main entry point for the application.
    <STAThread()> _
    Public Shared Sub Main()
        ' The "Analyzer" path skips tracing, splash and version checks and opens one fixed report
        ' after logon. Convert.ToBoolean accepts only "True"/"False" in any case, so any other
        ' text throws here.
        If ConfigurationSettings.AppSettings("Analyzer") IsNot Nothing AndAlso Convert.ToBoolean(ConfigurationSettings.AppSettings("Analyzer")) = True Then
            If Logon() = True Then
                mReportDesigner = New RDbReportDesigner
                mReportDesigner.ReportName = "KM_TWOCHARTS"
                mReportDesigner.Run()
            End If
        Else
            ' The file version is used only for the splash screen display.
            Dim lThisAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(RDbReportDesigner))
            Dim lFileVersion As FileVersionInfo = Nothing
            If lThisAssembly IsNot Nothing Then
                lFileVersion = FileVersionInfo.GetVersionInfo(lThisAssembly.Location)
            End If
            If (ConfigurationSettings.AppSettings("Splashscreen") IsNot Nothing) Then
                mShowSplashScreen = Convert.ToBoolean(ConfigurationSettings.AppSettings("Splashscreen"))
            End If
            If (ConfigurationSettings.AppSettings("Offline") IsNot Nothing) Then
                mOfflinemode = Convert.ToBoolean(ConfigurationSettings.AppSettings("Offline"))
            End If
            ' Tracing, the assert popup and the unhandled-exception handlers are set up before any
            ' logon so later failures are recorded.
            Log.OpenTrace("RD")
            Log.Push(Log.Level.Info, "Info: Report Designer Start. Revision: " & RDCommon.RDAssemblyVersionNumber, Nothing)
            BExAssertMessagePopup.Init("BEx Report Designer", BExTrace.GetTraceFileName, Nothing, "RD revision " & RDCommon.RDAssemblyVersionNumber)
            BExAssertMessagePopup.DisplayToolInfo = True
            Handlers.RegisterUnhandledExceptionsHandlers()

            ' Offline mode never logs on and returns before the final splash cleanup, since no
            ' splash was shown on this path.
            If mOfflinemode Then
                mReportDesigner = New RDbReportDesigner
                mReportDesigner.Run(mOfflinemode)
                Return
            Else
                If Logon() = True Then
                    ' When the server marks app access with "X" and does not support this tool,
                    ' the user sees the access message and is logged off.
                    If CommunicationFactory.SAPConnection.CustomPropertyGet("BEX_APPS_ACCESS") = "X" AndAlso Not CommunicationFactory.SAPConnection.IsBExSupported("BEXRD") Then
                        MsgBox(CommunicationFactory.SAPConnection.BExAccessTool)
                        CommunicationFactory.LogOff()
                        Return
                    ElseIf BExSystemProperties.CheckCTOAndGuiAttached(Nothing, BExSAPConnection.BExDebugLevel.Unknown) Then
                        If mShowSplashScreen Then
                            BExSplashScreen.ShowSplashScreen(BExApps.BExRD, lFileVersion, "")
                        End If
                        ' The splash screen is hidden before the error box so the message is not
                        ' covered.
                        If (CommunicationFactory.SAPConnection.ServerVersion < mcApolloBeta) Then
                            If mShowSplashScreen Then
                                BExSplashScreen.HideSplashScreen()
                            End If
                            Message.Error("", RDCommon.GetTextFromBW("726", "BW Server version:", "", "", "", "") & " " & CommunicationFactory.SAPConnection.ServerVersion & vbCrLf & RDCommon.GetTextFromBW("702", "You need to connect to a BW system 7.x or higher", "", "", "", ""))
                        Else
                            ' The Try guards only the connection log entry; the designer is
                            ' created either way.
                            Try
                                If CommunicationFactory.Connected Then
                                    Log.Push(Log.Level.Info, "Connected. System: " & CommunicationFactory.SAPConnection.BWSystem, Nothing)
                                End If
                            Catch ex As Exception
                                Log.Push(Log.Level.Info, "Not Connected.", Nothing)
                            End Try
                            ' ===========================================================================
                            '     Create and run the Report Designer
                            ' ===========================================================================
                            mReportDesigner = New RDbReportDesigner()
                            mReportDesigner.Run()
                        End If
                    ElseIf CommunicationFactory.Connected Then
                    End If
                End If
            End If
            ' Skipped if InitializedHandler already hid the splash and cleared the flag.
            If mShowSplashScreen Then
                BExSplashScreen.HideSplashScreen()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The result is the connection state after the logon attempt, so a failed or cancelled logon
    ''' gives False.
    ''' </summary>
    Private Shared Function Logon() As Boolean
        CommunicationFactory.LogOn(False, 1, False, False, BExSAPConnection.BExDebugLevel.Unknown)
        Logon = CommunicationFactory.Connected
    End Function


    ''' <summary>
    ''' Hides the splash screen once the designer has initialized and clears the flag so Main does
    ''' not hide it again.
    ''' </summary>
    Private Shared Sub InitializedHandler(ByVal iSender As Object, ByVal iE As EventArgs) Handles mReportDesigner.Initialized
        If mShowSplashScreen Then
            BExSplashScreen.HideSplashScreen()
            mShowSplashScreen = False
        End If
    End Sub


End Class
