' Stand-in for the report designer, a whole host program that is not rebuilt here.
Namespace com.sap.bi.et.ReportDesigner

    Public Class RDbReportDesigner
        Public Property ReportName As String
        Public Event Initialized(ByVal iSender As Object, ByVal iE As EventArgs)

        Public Sub Run(Optional ByVal iOffline As Boolean = False)
            Dim lForm As New Form With {.Text = "Report Designer " & ReportName & " - " & If(iOffline, "offline", CommunicationFactory.SAPConnection.BWSystem)}
            AddHandler lForm.Shown, Sub() RaiseEvent Initialized(Me, EventArgs.Empty)
            Application.Run(lForm)
        End Sub
    End Class

    Public Class RDCommon
        Public Shared ReadOnly Property RDAssemblyVersionNumber As String = GetType(RDCommon).Assembly.GetName.Version.ToString

        Public Shared Function GetTextFromBW(ByVal iNumber As String, ByVal iDefaultText As String, ByVal iP1 As String, ByVal iP2 As String, ByVal iP3 As String, ByVal iP4 As String) As String
            Dim lText = CommunicationFactory.SAPConnection.CustomPropertyGet(iNumber)
            Return If(lText = "", iDefaultText, lText)
        End Function
    End Class

End Namespace
