''' <summary>Fixed texts of PXC_TB (TextBoxes) and PXC_DI (Divide): keywords, tags, system variable and command names, prompts and messages.</summary>
Public Module Globals

    ' ---- PXC_TB (TextBoxes) ----

    ' Style keywords. StringResult returns them as written here; their first letters differ.
    Public Const TEXTSTYLE_SQUARE As String = "Square"
    Public Const TEXTSTYLE_ROUNDED As String = "Rounded"
    Public Const TEXTSTYLE_CROSSED As String = "Crossed"
    ' Ends PXC_TB without drawing.
    Public Const TEXTSTYLE_EXIT As String = "Exit"
    ' Default style of the first run. Not TEXTSTYLE_SQUARE, which TB swaps for TEXTSTYLE_EXIT.
    Public Const TEXTSTYLE_DEFAULT As String = TEXTSTYLE_ROUNDED

    ' Tags of the chosen style: STYLE_SQUARE draws TextBox3*, STYLE_ROUNDED TextBox2*, STYLE_CROSSED TextBox1*.
    Public Const STYLE_SQUARE As String = "STYLE_SQUARE"
    Public Const STYLE_ROUNDED As String = "STYLE_ROUNDED"
    Public Const STYLE_CROSSED As String = "STYLE_CROSSED"

    ' Variant keywords; their first letters differ. TEXTTYPE_BLANK maps to no variant, so nothing is drawn for it.
    Public Const TEXTTYPE_BLANK As String = "Blank"
    Public Const TEXTTYPE_LARGE As String = "Large"
    Public Const TEXTTYPE_NARROW As String = "Narrow"
    Public Const TEXTTYPE_STANDARD As String = "Standard"
    ' Not offered as a keyword; TB ends when the variant answer is this.
    Public Const TEXTTYPE_EXIT As String = "Exit"
    ' Default variant of the first run; offered for every style.
    Public Const TEXTTYPE_DEFAULT As String = TEXTTYPE_STANDARD

    ' Tags of the chosen variant.
    Public Const VARIANT_LARGE As String = "VARIANT_LARGE"
    Public Const VARIANT_NARROW As String = "VARIANT_NARROW"
    Public Const VARIANT_STANDARD As String = "VARIANT_STANDARD"
    Public Const VARIANT_EXIT As String = "VARIANT_EXIT"

    ' Keywords of the first-corner prompt: pick a text to frame, or abort. The default is
    ' CORNER_TEXT, or CORNER_EXIT when only that is offered.
    Public Const CORNER_TEXT As String = "Text"
    Public Const CORNER_EXIT As String = "Exit"

    ' Keyword of the text selection prompt that stops PXC_TB.
    Public Const CANCEL_UC As String = "Cancel"

    ' Runtime type names (GetType().Name) of the two text entities.
    Public Const PARAMETER_DBText As String = "DBText"
    Public Const PARAMETER_MText As String = "MText"

    ' Prompts. AutoCAD adds the keywords and the default before the final colon.
    Public Const STYLE_SELECT As String = "Select the frame style: "
    Public Const TEXTTYPE_SELECT As String = "Select the frame variant: "
    Public Const FIRST_CORNER_SELECT As String = "Specify first corner: "
    Public Const OPPOSITE_CORNER_SELECT As String = "Specify opposite corner: "
    Public Const SELECT_TEXT As String = "Select text to frame: "

    ' Messages. No braces, because WriteMessage may format them.
    Public Const INVALID_OBJECT As String = "The object must be a single-line or multiline text."
    Public Const COMMAND_CANCELLED As String = "Command cancelled."
    ' Shown alone or followed by the prompt status.
    Public Const PROMPT_ERROR As String = "Invalid input. "
    ' Followed by the type name and "]".
    Public Const PROMPT_ERROR2 As String = "The selected object is not text ["
    ' Caption of the message box that shows an exception.
    Public Const TITLE_TXT As String = "ValnoLin error"

    ' ---- PXC_DI (Divide) ----

    ' System variables. The point display mode and size are set when they are 0, so the points show.
    Public Const sysPDMODE As String = "PDMODE"
    Public Const sysPDSIZE As String = "PDSIZE"
    ' Decimal places of the rounding.
    Public Const sysLUPREC As String = "LUPREC"
    ' Command echo: 0 while DIVIDE runs through acedCmd, its earlier value afterwards.
    Public Const sysCMDECHO As String = "CMDECHO"

    ' Host commands: UCS gets "w" before the point run and "p" after it; DIVIDE gets the object and the count.
    Public Const _ucs_cmd As String = "_.UCS"
    Public Const _divide_cmd As String = "_.DIVIDE"

    ' Mode keywords; the default is Points.
    Public Const __points As String = "Points"
    Public Const __objects As String = "Objects"
    Public Const _curdefdivide As String = __points

    ' Tags of the running mode; they differ.
    Public Const p_di_point As String = "DividePoints"
    Public Const p_di_entity As String = "DivideObject"

    ' Method keywords; the default is Integer.
    Public Const _integer_variable As String = "Integer"
    Public Const _distance_variable As String = "Distance"
    Public Const _curdef_S_DIVIDE As String = _integer_variable

    ' Keywords after each result: ask again, or keep the result. Enter keeps it.
    Public Const __repeat_divide As String = "Repeat"
    Public Const __exit As String = "Exit"

    ' Prompts. AutoCAD adds the keywords and the default before the final colon.
    Public Const _keyword_divide As String = "Select what to divide: "
    Public Const _select_method As String = "Divide by number of segments or by distance: "
    Public Const _select_again As String = "Divide again or keep this result: "
    Public Const _select_point As String = "Specify first point: "
    Public Const _select_second_point As String = "Specify second point: "
    Public Const _first_entity_selection As String = "Select an object to divide: "
    ' _point_divide, the length, then _enter_integer or _enter_length.
    Public Const _point_divide As String = "The length is "
    Public Const _enter_integer As String = ". Enter the number of segments: "
    Public Const _enter_length As String = ". Enter the segment distance: "
    ' Retry of the count: _pXC_integer_message, the length, _pXC_integer_message2.
    Public Const _pXC_integer_message As String = "The length is "
    Public Const _pXC_integer_message2 As String = ". Enter a whole number of segments from 2 up to the length: "
    ' Retry of the distance: message, half the length, message2, the length, __new_length_message.
    Public Const _pXC_distance_message As String = "The distance must be at most "
    Public Const _pXC_distance_message2 As String = ", half of the length "
    Public Const __new_length_message As String = ". Enter the segment distance: "

    ' Result line: {0} count, {1} _segment or _segments, {2} segment distance, {3} length. It ends
    ' the line, because the Repeat/Exit prompt follows at once.
    Public Const _divide_result As String = "{0} {1} of {2} along a length of {3}." & Microsoft.VisualBasic.Constants.vbLf
    Public Const _segment As String = "segment"
    Public Const _segments As String = "segments"

    ' Messages. No braces, because WriteMessage may format them.
    Public Const _cancel_PXC_DI As String = "PXC_DI cancelled."
    ' Shown alone or followed by the prompt status.
    Public Const _invalid_PXC_DI As String = "Invalid input in PXC_DI. "
    Public Const _unexpected_status As String = "Unexpected prompt status: "
    Public Const _cancel_PXC_DIV_int_break As String = "Division cancelled."
    Public Const _PXC_DI_cancel_integer As String = "Number of segments cancelled."
    Public Const _invalid_entry_pXC_DI_integer As String = "The number of segments is not valid."
    Public Const _cancel_PXC_DI_distance As String = "Segment distance cancelled."
    Public Const _invalid_entry_pXC_DI_distance As String = "The segment distance is not valid."
    Public Const _cancel_PXC_DI_selection As String = "Object selection cancelled."
    ' Followed by the type name and "]".
    Public Const _invalid_divide_selection As String = "This object cannot be divided ["
    ' Caption of the message box that shows an exception.
    Public Const _error_caption As String = "ValnoLin error"

End Module
