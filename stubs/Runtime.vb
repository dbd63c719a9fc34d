' Part of the AutoCAD stand-in: Autodesk.AutoCAD.Runtime, the attributes and the start interface
' that the host reads when it loads a plug-in.
Namespace Autodesk.AutoCAD.Runtime

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
    End Enum

    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property Flags As CommandFlags

        Public Sub New(ByVal globalName As String, Optional ByVal flags As CommandFlags = CommandFlags.Modal)
            Me.GlobalName = globalName
            Me.Flags = flags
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

    Public NotInheritable Class Converter
        ''' <summary>A distance as AutoCAD writes it in decimal units, with the given
        ''' number of decimal places (trailing zeros kept); Current follows LUNITS.</summary>
        Public Shared Function DistanceToString(ByVal value As Double, ByVal format As DatabaseServices.DistanceUnitFormat, ByVal precision As Integer) As String
            If format = DatabaseServices.DistanceUnitFormat.Current Then format = CShort(ApplicationServices.Application.GetSystemVariable("LUNITS"))
            If format = DatabaseServices.DistanceUnitFormat.Decimal Then Return value.ToString("F" & precision, Globalization.CultureInfo.InvariantCulture)
            ' In this stub, any format other than decimal throws eInvalidInput. AutoCAD also
            ' writes scientific, engineering, architectural and fractional distances.
            Throw New Exception(ErrorStatus.InvalidInput)
        End Function

        ''' <summary>A distance written in decimal units.</summary>
        Public Shared Function StringToDistance(ByVal distance As String) As Double
            Dim value As Double
            ' Only decimal numbers parse in this stub. AutoCAD also reads distances in its other
            ' unit formats, such as feet and inches.
            If Not Double.TryParse(distance.Trim(), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, value) Then Throw New Exception(ErrorStatus.InvalidInput)
            Return value
        End Function
    End Class

    Public Enum LispDataType
        None = 5000
        Real = 5001
        Point2d = 5002
        Int16 = 5003
        Angle = 5004
        Text = 5005
        ObjectId = 5006
        SelectionSet = 5007
        Orientation = 5008
        Point3d = 5009
        Int32 = 5010
        Void = 5014
        ListBegin = 5016
        ListEnd = 5017
        DottedPair = 5018
        Nil = 5019
        T_atom = 5021
    End Enum

    Public Enum ErrorStatus
        OK = 0
        InvalidInput = 5
        KeyNotFound = 3
        DuplicateKey = 4
        NullObjectId = 6
        WasErased = 13
        NotOpenForWrite = 37
        InvalidKey = 11
        UnknownHandle = 96
        RegAppIdNotFound = 123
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

Namespace Autodesk.AutoCAD.Runtime

    ''' <summary>Run-time class information; here, a managed entity type's DXF name.</summary>
    Public Class RXClass
        Public ReadOnly Property DxfName As String
        Public ReadOnly Property Name As String

        Private Sub New(ByVal name As String, ByVal dxfName As String)
            Me.Name = name
            Me.DxfName = dxfName
        End Sub

        Public Shared Function GetClass(ByVal type As Type) As RXClass
            ' This stub creates an instance to read the DXF name, so the type needs a
            ' parameterless constructor here. AutoCAD reads the registered class instead.
            Dim ent As DatabaseServices.Entity = TryCast(Activator.CreateInstance(type), DatabaseServices.Entity)
            Return New RXClass("AcDb" & type.Name, If(ent Is Nothing, Nothing, ent.DxfName))
        End Function
    End Class

End Namespace
