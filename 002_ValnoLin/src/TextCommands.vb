''' <summary>Fixed texts of the text-on-line commands PXC_DML, PXC_TL1, PXC_TL2 and PXC_TL3: keywords, command tags, selection filters, prompts and messages.</summary>
Public NotInheritable Class TextCommands
    ' Keywords of the PXC_DML prompt. StringResult returns them as written here. They start with
    ' different letters, so the first letter is enough to choose one.
    Public Const cDrawDimBy_Enter As String = "Enter"
    Public Const cDrawDimBy_Select As String = "Select"
    Public Const cDrawDimBy_Close As String = "Close"
    ' Not a keyword. It marks that no PXC_DML mode has been chosen yet.
    Public Const cDrawDimBy_NotDefined As String = "NotDefined"

    ' Keywords of the PXC_TL1/TL2/TL3 prompt. They work the same way as the PXC_DML keywords.
    Public Const cDrawTextBy_Enter As String = "Enter"
    Public Const cDrawTextBy_Select As String = "Select"
    Public Const cDrawTextBy_Close As String = "Close"
    ' Not a keyword. It marks that no text mode has been chosen yet.
    Public Const cDrawTextBy_NotDefined As String = "NotDefined"

    ' These tags say which text command is running. They must all differ, because they choose
    ' the text height and the remembered label.
    Public Const cDrawTextLine As String = "TextLine"
    Public Const cDrawTextSpace As String = "TextSpace"
    Public Const cDrawTextDimLine As String = "TextDimLine"
    ' The label offered before a command has remembered one.
    Public Const cDrawTextNone As String = "TEXT"

    ' DXF names for the selection filters. The selected objects are cast to Line.
    Public Const cSelectDimension As String = "LINE"
    Public Const cSelectLine As String = "LINE"

    ' Prompts. When a prompt has keywords or a default, they are shown before the final colon.
    Public Const cMsgDimTextBy As String = "Measure lines by: "
    Public Const cMsgDrawTextBy As String = "Place the text on lines by: "
    Public Const cMsgPromptTextString As String = "Enter text: "
    Public Const cMsgPromptStPoint As String = "Specify first point: "
    Public Const cMsgPromptEndPoint As String = "Specify second point: "
    Public Const cMsgPromptSelDimLines As String = "Select lines: "

    ' Messages. They contain no braces, because WriteMessage may format them.
    Public Const cMsgCancel As String = "Command cancelled."
    Public Const cMsgError As String = "The input could not be read."
    Public Const cMsgUnknownStringError As String = "Unknown option."
    ' Shown as cMsgSelectionStatusError, then the status name, then cMsgPeriod.
    Public Const cMsgSelectionStatusError As String = "The selection ended with status "
    Public Const cMsgPeriod As String = "."
    ' Caption of the message box that shows an exception.
    Public Const cMsgExceptionError As String = "ValnoLin error"
End Class
