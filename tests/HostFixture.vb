''' <summary>
''' Loads the plug-in into the host once, as the start command does, and keeps what the load left.
''' Every test class shares it through the "host" collection, so the tests run one at a time.
''' </summary>
Public Class HostFixture
    Public Shared StatusAfterLoad As String

    Public Sub New()
        Host.Start({GetType(ValnoLin.Apps).Assembly.Location, GetType(ValnoLin.NetUpdate).Assembly.Location})
        StatusAfterLoad = ValnoLin.Apps.status
    End Sub

    ''' <summary>What the host printed while the action ran.</summary>
    Public Shared Function Printed(ByVal action As Action) As String
        Dim previous As IO.TextWriter = Output.Writer
        Dim captured As New IO.StringWriter()
        Output.Writer = captured
        Try
            action()
        Finally
            Output.Writer = previous
        End Try
        Return captured.ToString()
    End Function
End Class

<CollectionDefinition("host")>
Public Class HostCollection
    Implements ICollectionFixture(Of HostFixture)
End Class
