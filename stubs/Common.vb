' Stand-ins for the common libraries: trace, messages, exception handlers, splash screen, system checks.
Namespace com.sap.bi.et.common

    Public Class Log
        Public Enum Level
            Info
            [Error]
        End Enum

        Public Shared Sub OpenTrace(ByVal iName As String)
            BExTrace.GetTraceFileName = IO.Path.Combine(IO.Path.GetTempPath, iName & ".trc")
            IO.File.WriteAllText(BExTrace.GetTraceFileName, "")
        End Sub

        Public Shared Sub Push(ByVal iLevel As Level, ByVal iText As String, ByVal iException As Exception)
            IO.File.AppendAllText(BExTrace.GetTraceFileName, $"{Now:s} {iLevel} {iText} {iException}{Environment.NewLine}")
        End Sub
    End Class

    Public Class BExTrace
        Public Shared Property GetTraceFileName As String
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExMsg

    Public Class Message
        Public Shared Sub [Error](ByVal iTitle As String, ByVal iText As String)
            Log.Push(Log.Level.Error, iText, Nothing)
            MessageBox.Show(iText, iTitle, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Sub
    End Class

    Public Class BExAssertMessagePopup
        Public Shared Property DisplayToolInfo As Boolean

        Public Shared Sub Init(ByVal iTitle As String, ByVal iTraceFile As String, ByVal iOwner As IWin32Window, ByVal iToolInfo As String)
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.fsh

    Public Class Handlers
        Public Shared Sub RegisterUnhandledExceptionsHandlers()
            AddHandler Application.ThreadException, Sub(iSender, iE) BExMsg.Message.Error("", iE.Exception.ToString)
            AddHandler AppDomain.CurrentDomain.UnhandledException, Sub(iSender, iE) BExMsg.Message.Error("", iE.ExceptionObject.ToString)
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.BExControls

    Public Enum BExApps
        BExRD
    End Enum

    Public Class BExSplashScreen
        Private Shared mForm As Form

        Public Shared Sub ShowSplashScreen(ByVal iApp As BExApps, ByVal iFileVersion As FileVersionInfo, ByVal iText As String)
            mForm = New Form With {.Text = $"{iApp} {iFileVersion?.FileVersion} {iText}", .Size = New Drawing.Size(300, 100)}
            mForm.Show()
        End Sub

        Public Shared Sub HideSplashScreen()
            mForm?.Close()
            mForm = Nothing
        End Sub
    End Class

End Namespace

Namespace com.sap.bi.et.common.appl

    Public Class BExSystemProperties
        Public Shared Function CheckCTOAndGuiAttached(ByVal iOwner As IWin32Window, ByVal iDebugLevel As BExSAPConnection.BExDebugLevel) As Boolean
            Return CommunicationFactory.SAPConnection.CustomPropertyGet("CTOAndGuiAttached") = "X"
        End Function
    End Class

End Namespace
