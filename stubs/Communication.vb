' Stand-in for the server connection: the server is a plain key=value file named by RD_SERVER.
Namespace com.sap.bi.et.Communication

    Public Class CommunicationFactory
        Public Shared Property SAPConnection As BExSAPConnection

        Public Shared ReadOnly Property Connected As Boolean
            Get
                Return SAPConnection IsNot Nothing
            End Get
        End Property

        Public Shared Sub LogOn(ByVal iPrompt As Boolean, ByVal iClient As Integer, ByVal iSilent As Boolean, ByVal iReuse As Boolean, ByVal iDebugLevel As BExSAPConnection.BExDebugLevel)
            Dim lFile = Environment.GetEnvironmentVariable("RD_SERVER")
            SAPConnection = If(IO.File.Exists(lFile), New BExSAPConnection(lFile), Nothing)
        End Sub

        Public Shared Sub LogOff()
            SAPConnection = Nothing
        End Sub
    End Class

    Public Class BExSAPConnection
        Public Enum BExDebugLevel
            Unknown
        End Enum

        Private ReadOnly mValues As New Dictionary(Of String, String)
        Public ReadOnly BExAccessTool, ServerVersion, BWSystem As String

        Public Sub New(ByVal iFile As String)
            For Each lLine In IO.File.ReadAllLines(iFile)
                Dim lPair = lLine.Split("=".ToCharArray, 2)
                If lPair.Length = 2 Then mValues(lPair(0).Trim) = lPair(1).Trim
            Next
            BExAccessTool = CustomPropertyGet("BExAccessTool")
            ServerVersion = CustomPropertyGet("ServerVersion")
            BWSystem = CustomPropertyGet("BWSystem")
        End Sub

        Public Function CustomPropertyGet(ByVal iName As String) As String
            Return If(mValues.ContainsKey(iName), mValues(iName), "")
        End Function

        Public Function IsBExSupported(ByVal iTool As String) As Boolean
            Return CustomPropertyGet("BExSupported").Split(","c).Contains(iTool)
        End Function
    End Class

End Namespace
