' Part of the AutoCAD stand-in: Autodesk.AutoCAD.Runtime, the attributes and the start interface
' that the host reads when it loads a plug-in.
Namespace Autodesk.AutoCAD.Runtime

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class LispFunctionAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String

        Public Sub New(ByVal globalName As String)
            Me.GlobalName = globalName
        End Sub
    End Class

    Public Enum ErrorStatus
        OK = 0
        InvalidInput = 5
        KeyNotFound = 3
        DuplicateKey = 4
        NullObjectId = 6
        WasErased = 13
        NotOpenForWrite = 37
        InvalidKey = 11
    End Enum

    ''' <summary>AutoCAD's exception: its message is the error status' name.</summary>
    Public Class Exception
        Inherits System.Exception
        Public ReadOnly Property ErrorStatus As ErrorStatus

        Public Sub New(ByVal status As ErrorStatus)
            MyBase.New("e" & status.ToString())
            ErrorStatus = status
        End Sub
    End Class

End Namespace
