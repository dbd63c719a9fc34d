' My.Resources: one string property per resource key, read from the embedded
' ValnoLin.Properties.Resources table (Properties/Resources.resx).
Namespace My.Resources

    ''' <summary>
    ''' HideModuleName lets callers write My.Resources.arc rather than My.Resources.Resources.arc.
    ''' Because the module is Friend, its properties are visible only inside this assembly.
    ''' </summary>
    <Global.Microsoft.VisualBasic.HideModuleName()>
    Friend Module Resources

        ''' <summary>
        ''' An identifier cannot start with a digit, so both this property and its key carry a
        ''' leading underscore. The resx entry must be named "_360" exactly, or the getter returns
        ''' Nothing.
        ''' </summary>
        Friend ReadOnly Property _360() As String
            Get
                ' Every getter in this module works the same way. The shared ResourceManager of
                ' ValnoLin.Properties.Resources looks up the key for the Culture given, and uses
                ' the thread's current UI culture when that Culture is Nothing. A missing
                ' specific-culture entry falls back to its parent culture and then to the neutral
                ' resources.
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("_360", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The key is the single upper-case letter "A". ResourceManager matches keys
        ''' case-sensitively unless IgnoreCase is set, so a resx entry "a" would not be found here.
        ''' </summary>
        Friend ReadOnly Property A() As String
            Get
                ' Nothing is cached in this module. Each read calls GetString again, so setting
                ' Properties.Resources.Culture between two reads can give two different texts.
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("A", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The keys "acadACI" and "acadColorIdx" are separate entries. One is never used as a
        ''' fallback for the other.
        ''' </summary>
        Friend ReadOnly Property acadACI() As String
            Get
                ' If a key exists but its resource is not a string, GetString throws
                ' InvalidOperationException rather than returning text. The resx entry behind each
                ' property must therefore be a string.
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("acadACI", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property acadColorIdx() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("acadColorIdx", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The property name and the key are spelled the same here and in every other property.
        ''' Renaming one without the other compiles fine, but the getter then returns Nothing at run
        ''' time.
        ''' </summary>
        Friend ReadOnly Property arc() As String
            Get
                ' When the key is in no culture's resources, GetString returns Nothing. If no
                ' resource set can be found at all, it throws MissingManifestResourceException.
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("arc", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Upper-case key "B". Case matters for the lookup even though VB identifiers ignore it.
        ''' </summary>
        Friend ReadOnly Property B() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("B", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "bb", lower case, distinct from "B".
        ''' </summary>
        Friend ReadOnly Property bb() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bb", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "Begin_and" and "Begin_or" are two separate entries. Only the suffix after the
        ''' underscore tells them apart.
        ''' </summary>
        Friend ReadOnly Property Begin_and() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Begin_and", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Reads key "Begin_or". The text returned is whatever the resx holds; nothing here joins
        ''' it with the "Begin_and" text.
        ''' </summary>
        Friend ReadOnly Property Begin_or() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Begin_or", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "block". This is a different entry from "byBlock"; keys are matched whole, not by
        ''' substring.
        ''' </summary>
        Friend ReadOnly Property block() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("block", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property blue() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("blue", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The run of keys from "bml" to "bnp" differ only in their last letters. A one-letter slip
        ''' in a key returns Nothing rather than a neighbour's text.
        ''' </summary>
        Friend ReadOnly Property bml() As String
            Get
                ' Reads key "bml" under the shared Culture.
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bml", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Reads key "bmn"; as with the other getters, it returns Nothing if the key is absent in
        ''' every fallback culture.
        ''' </summary>
        Friend ReadOnly Property bmn() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmn", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bmp() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmp", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bmr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bmt() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmt", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bmv() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmv", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bmx() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmx", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bmz() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bmz", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "bnb" starts the "bn" run. Each of these keys is looked up on its own.
        ''' </summary>
        Friend ReadOnly Property bnb() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnb", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnd() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnd", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnf() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnf", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnh() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnh", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnj() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnj", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnl() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnl", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnn() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnn", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bnp() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bnp", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "bov". The lookup is case-sensitive, so the resx name must stay lower case.
        ''' </summary>
        Friend ReadOnly Property bov() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bov", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "box", a whole-key match separate from the "bo" and "bq" keys around it.
        ''' </summary>
        Friend ReadOnly Property box() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("box", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bqr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bqr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property bqt() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("bqt", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "BreakAtIntersectionFailure" and "MSGBreakAtIntersection" share words but are unrelated
        ''' keys. Changing one text leaves the other as it is.
        ''' </summary>
        Friend ReadOnly Property BreakAtIntersectionFailure() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("BreakAtIntersectionFailure", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "Breaking", with a capital B. A resx entry "breaking" would not match.
        ''' </summary>
        Friend ReadOnly Property Breaking() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Breaking", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The "by" keys ("byAci", "byBlock", "byColor", "byLayer", "byPen") are five independent
        ''' entries.
        ''' </summary>
        Friend ReadOnly Property byAci() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("byAci", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property byBlock() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("byBlock", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property byColor() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("byColor", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property byLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("byLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property byPen() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("byPen", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' This reads the resx entry "Cancel". It is separate from any constant with the same
        ''' spelling elsewhere, so editing the resx changes only this property's text.
        ''' </summary>
        Friend ReadOnly Property Cancel() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Cancel", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property chf() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("chf", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "CHNG04" and "CHNG042" are unrelated entries despite their shared start, because
        ''' ResourceManager matches whole keys.
        ''' </summary>
        Friend ReadOnly Property CHNG04() As String
            Get
                ' Reads "CHNG042". The digits are part of the key, and a leading zero must be kept
                ' in the resx name.
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG04", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG042() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG042", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG044() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG044", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG045() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG045", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG046() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG046", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG047() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG047", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG048() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG048", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG049() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG049", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "CHNG050". The numbered CHNG keys are independent and can be translated one by one.
        ''' </summary>
        Friend ReadOnly Property CHNG050() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG050", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG051() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG051", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "CHNG060". Adding a new numbered text needs both a resx entry and a property like
        ''' this one, with the same name in both.
        ''' </summary>
        Friend ReadOnly Property CHNG060() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG060", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property CHNG061() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CHNG061", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "circle" and "circles" are two keys. The plural is its own entry, not derived from the
        ''' singular.
        ''' </summary>
        Friend ReadOnly Property circle() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("circle", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property circles() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("circles", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' A property named Close sits beside Open and Hide. Calls written as My.Resources.Close
        ''' keep it apart from methods of the same name on forms or documents.
        ''' </summary>
        Friend ReadOnly Property Close() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Close", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "closeall", all lower case. This is a different entry from "Close".
        ''' </summary>
        Friend ReadOnly Property closeall() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("closeall", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The "clrIn..." and "clrIsSpec..." keys are five separate entries. Their texts are not
        ''' combined by this code.
        ''' </summary>
        Friend ReadOnly Property clrInACADACITable() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("clrInACADACITable", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property clrInACADWithoutXent() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("clrInACADWithoutXent", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property clrInADCITable() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("clrInADCITable", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property clrIsSpecAsArgb() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("clrIsSpecAsArgb", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property clrIsSpecAsColor() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("clrIsSpecAsColor", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Returns the resx text stored under "CMDECHO". This getter only reads text; it does not
        ''' query or set anything in the host.
        ''' </summary>
        Friend ReadOnly Property CMDECHO() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("CMDECHO", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "color". This is a different entry from "curColor" and "layer_curColor".
        ''' </summary>
        Friend ReadOnly Property color() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("color", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property ComingSoon() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ComingSoon", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property curColor() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("curColor", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property cyan() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("cyan", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "dataTyp", "dataTypComplexclr" and "net_dataTyp" are three separate keys. The "net_"
        ''' prefix is part of the key name.
        ''' </summary>
        Friend ReadOnly Property dataTyp() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("dataTyp", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property dataTypComplexclr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("dataTypComplexclr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "definedByLayer", matched case-sensitively.
        ''' </summary>
        Friend ReadOnly Property definedByLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("definedByLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The key must match "Distance_Acumulated" exactly as spelled here, or the lookup returns
        ''' Nothing.
        ''' </summary>
        Friend ReadOnly Property Distance_Acumulated() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Distance_Acumulated", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "distancekeyword", all lower case.
        ''' </summary>
        Friend ReadOnly Property distancekeyword() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("distancekeyword", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "dRG", with mixed case. Both the lower-case d and the upper-case RG must match.
        ''' </summary>
        Friend ReadOnly Property dRG() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("dRG", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property E() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("E", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "ellipse".
        ''' </summary>
        Friend ReadOnly Property ellipse() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ellipse", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "End_and" and "End_or" mirror the two Begin keys, but all four are looked up separately.
        ''' </summary>
        Friend ReadOnly Property End_and() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("End_and", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property End_or() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("End_or", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "Error_System". The text is returned as stored; no formatting is applied here.
        ''' </summary>
        Friend ReadOnly Property Error_System() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Error_System", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The key is spelled "everthingIn", and the resx entry must use that same spelling.
        ''' </summary>
        Friend ReadOnly Property everthingIn() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("everthingIn", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "excepStr". Any placeholders in the stored text are left for the caller to fill.
        ''' </summary>
        Friend ReadOnly Property excepStr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("excepStr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The brackets only escape the Exit keyword in the property name. The key passed to
        ''' GetString is plain lower-case "exit", without brackets.
        ''' </summary>
        Friend ReadOnly Property [exit]() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("exit", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "exitNode", a separate entry from "exit".
        ''' </summary>
        Friend ReadOnly Property exitNode() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("exitNode", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property ez() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ez", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Single lower-case key "f".
        ''' </summary>
        Friend ReadOnly Property f() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("f", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "filterKeywordColor" and "filterKeywordLayer" are two entries. Each is read on its own.
        ''' </summary>
        Friend ReadOnly Property filterKeywordColor() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("filterKeywordColor", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property filterKeywordLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("filterKeywordLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "firstpt", "secondpt", "thirdpt" and "nextpt" are independent keys. No order among them
        ''' is enforced here.
        ''' </summary>
        Friend ReadOnly Property firstpt() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("firstpt", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "Get_an_integer". The result is a String, like every property in this module.
        ''' </summary>
        Friend ReadOnly Property Get_an_integer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Get_an_integer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property green() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("green", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property Hide() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Hide", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "inclinedtheta".
        ''' </summary>
        Friend ReadOnly Property inclinedtheta() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("inclinedtheta", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property indexACADACI() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("indexACADACI", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "invalidobject", all lower case. It is read from the resx, not from any constant of
        ''' similar meaning.
        ''' </summary>
        Friend ReadOnly Property invalidobject() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("invalidobject", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property keepCurrentLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("keepCurrentLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "keyword_entered".
        ''' </summary>
        Friend ReadOnly Property keyword_entered() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("keyword_entered", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Single lower-case key "l".
        ''' </summary>
        Friend ReadOnly Property l() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("l", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property last() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("last", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "layer". It is distinct from the longer "layer_..." keys, which are matched as whole
        ''' names.
        ''' </summary>
        Friend ReadOnly Property layer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("layer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "layer_curColor". The underscore is part of the key.
        ''' </summary>
        Friend ReadOnly Property layer_curColor() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("layer_curColor", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property layer_currentLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("layer_currentLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "layerContains_WhichIndex".
        ''' </summary>
        Friend ReadOnly Property layerContains_WhichIndex() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("layerContains_WhichIndex", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property line() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("line", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property list() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("list", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property mgspickfirstpoint() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("mgspickfirstpoint", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property minarc() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("minarc", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "MLINE" is upper case and "mlinecom" lower case. Each getter must pass its key exactly
        ''' as written.
        ''' </summary>
        Friend ReadOnly Property MLINE() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("MLINE", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property mlinecom() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("mlinecom", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property move() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("move", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Among these keys, "MSGBreakAtIntersection", "MSGbreakoperationcancelled" and
        ''' "MSGRejectMessage" differ in case after the MSG prefix, and each resx name must follow
        ''' its own casing.
        ''' </summary>
        Friend ReadOnly Property MSGBreakAtIntersection() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("MSGBreakAtIntersection", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGbreakoperationcancelled() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("MSGbreakoperationcancelled", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property MSGRejectMessage() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("MSGRejectMessage", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Upper-case key "NEA".
        ''' </summary>
        Friend ReadOnly Property NEA() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("NEA", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property net_dataTyp() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("net_dataTyp", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "net_sysDrawClr". It is separate from "sysDrawClr", which reads a different entry.
        ''' </summary>
        Friend ReadOnly Property net_sysDrawClr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("net_sysDrawClr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property nextoffsetdistance() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("nextoffsetdistance", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property nextpt() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("nextpt", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "ninety", "oneEighty", "two7Zero" and "_360" all return Strings as stored. Any
        ''' conversion to a number is up to the caller.
        ''' </summary>
        Friend ReadOnly Property ninety() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ninety", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property noOb() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("noOb", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property numbernotselectable() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("numbernotselectable", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "numberofoffsets". It is independent of "nextoffsetdistance", "offset" and
        ''' "selectoffset".
        ''' </summary>
        Friend ReadOnly Property numberofoffsets() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("numberofoffsets", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property objectskipped() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("objectskipped", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property offset() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("offset", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property okayWeLeave() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("okayWeLeave", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property okClose() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("okClose", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property oneEighty() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("oneEighty", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "only".
        ''' </summary>
        Friend ReadOnly Property only() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("only", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property Open() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Open", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "OriginSet". It is read separately from "WorldSet" and "ThreePtOrigin".
        ''' </summary>
        Friend ReadOnly Property OriginSet() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("OriginSet", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Returns the resx text stored under "OSMODE". This getter does not query or set anything
        ''' in the host.
        ''' </summary>
        Friend ReadOnly Property OSMODE() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("OSMODE", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "oval_radius".
        ''' </summary>
        Friend ReadOnly Property oval_radius() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("oval_radius", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property partialDistance() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("partialDistance", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property pline() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("pline", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property polylinetype() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("polylinetype", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "pressescape".
        ''' </summary>
        Friend ReadOnly Property pressescape() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("pressescape", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "Prev_hidden_snapshot", with mixed case and underscores.
        ''' </summary>
        Friend ReadOnly Property Prev_hidden_snapshot() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Prev_hidden_snapshot", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property previouslyblocked() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("previouslyblocked", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property previouslymoved() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("previouslymoved", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property previousUCSRestored() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("previousUCSRestored", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "property1" to "property4" are four separate keys. The digit is part of each name.
        ''' </summary>
        Friend ReadOnly Property property1() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("property1", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property property2() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("property2", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property property3() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("property3", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property property4() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("property4", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "qsave". The text comes from the resx; this getter does not start anything.
        ''' </summary>
        Friend ReadOnly Property qsave() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("qsave", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property quadrant() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("quadrant", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Single lower-case key "r".
        ''' </summary>
        Friend ReadOnly Property r() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("r", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property ray() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ray", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property red() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("red", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "salir". It is used exactly as named and is not linked to "exit" or "Close".
        ''' </summary>
        Friend ReadOnly Property salir() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("salir", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property Saves() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Saves", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property savetime() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("savetime", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Upper-case key "SCALE".
        ''' </summary>
        Friend ReadOnly Property SCALE() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("SCALE", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property secondpt() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("secondpt", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "secondpt", "secondptdistance", "secondptline" and "secondptucs" share a prefix. Each is
        ''' still a whole-key lookup.
        ''' </summary>
        Friend ReadOnly Property secondptdistance() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("secondptdistance", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property secondptline() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("secondptline", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property secondptucs() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("secondptucs", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "selByCLR", "selByCLRorLayr" and "selByLayer" are three entries. Their mixed case must
        ''' be matched exactly in the resx.
        ''' </summary>
        Friend ReadOnly Property selByCLR() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selByCLR", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selByCLRorLayr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selByCLRorLayr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selByLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selByLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "selectBy" and "selectBy1" to "selectBy4" are five separate keys. The unnumbered one is
        ''' not a default for the others.
        ''' </summary>
        Friend ReadOnly Property selectBy() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectBy", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectBy1() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectBy1", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectBy2() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectBy2", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectBy3() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectBy3", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectBy4() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectBy4", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "Selected", with a capital S.
        ''' </summary>
        Friend ReadOnly Property Selected() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Selected", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectentcount() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectentcount", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectoffset() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectoffset", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selectsomething() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selectsomething", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selOwnObTypes() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selOwnObTypes", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property selSameLayer() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("selSameLayer", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "smthgWrong".
        ''' </summary>
        Friend ReadOnly Property smthgWrong() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("smthgWrong", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property specifineside() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("specifineside", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property specifybasept() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("specifybasept", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property specifyorigin() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("specifyorigin", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property specifyorigintopoint() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("specifyorigintopoint", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "styl".
        ''' </summary>
        Friend ReadOnly Property styl() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("styl", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property sysDrawClr() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("sysDrawClr", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Single upper-case key "T".
        ''' </summary>
        Friend ReadOnly Property T() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("T", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "Table". Called as My.Resources.Table, it stays apart from any type named Table.
        ''' </summary>
        Friend ReadOnly Property Table() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Table", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property ten() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ten", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "terminated".
        ''' </summary>
        Friend ReadOnly Property terminated() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("terminated", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property thirdpt() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("thirdpt", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property ThreePtOrigin() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ThreePtOrigin", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The keys "TUCO040" to "TUCO046" are looked up one by one. Their digits and leading zeros
        ''' must match the resx names.
        ''' </summary>
        Friend ReadOnly Property TUCO040() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUCO040", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUCO041() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUCO041", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUCO042() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUCO042", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUCO043() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUCO043", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUCO045() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUCO045", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUCO046() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUCO046", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' The "TUMO" keys are a separate group from the "TUCO" keys, even though the digits
        ''' overlap.
        ''' </summary>
        Friend ReadOnly Property TUMO040() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUMO040", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUMO041() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUMO041", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUMO042() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUMO042", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUMO044() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUMO044", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property TUMO045() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUMO045", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "TUT040".
        ''' </summary>
        Friend ReadOnly Property TUT040() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("TUT040", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property two7Zero() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("two7Zero", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Upper-case two-letter key "UA".
        ''' </summary>
        Friend ReadOnly Property UA() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("UA", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Returns the resx text stored under "UCS". This getter does not change any coordinate
        ''' system.
        ''' </summary>
        Friend ReadOnly Property UCS() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("UCS", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "UKNitem".
        ''' </summary>
        Friend ReadOnly Property UKNitem() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("UKNitem", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property valueClrIndex() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("valueClrIndex", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property view() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("view", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' "view", "ViewReported" and "ViewRestored" are three entries. The casing of the first
        ''' letter differs among them.
        ''' </summary>
        Friend ReadOnly Property ViewReported() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ViewReported", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property ViewRestored() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ViewRestored", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property violet() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("violet", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "whatToSel".
        ''' </summary>
        Friend ReadOnly Property whatToSel() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("whatToSel", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property white() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("white", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property WorldSet() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("WorldSet", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "wrongnumber", all lower case.
        ''' </summary>
        Friend ReadOnly Property wrongnumber() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("wrongnumber", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Single upper-case key "X". It is a different entry from "XLINE".
        ''' </summary>
        Friend ReadOnly Property X() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("X", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property XLINE() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("XLINE", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property yellow() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("yellow", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        Friend ReadOnly Property You_picked() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("You_picked", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Single upper-case key "Z". It is a different entry from "ZMessage".
        ''' </summary>
        Friend ReadOnly Property Z() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("Z", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

        ''' <summary>
        ''' Key "ZMessage". Like every getter here, it returns Nothing when the key is in no
        ''' resource set.
        ''' </summary>
        Friend ReadOnly Property ZMessage() As String
            Get
                Return Global.ValnoLin.Properties.Resources.ResourceManager.GetString("ZMessage", Global.ValnoLin.Properties.Resources.Culture)
            End Get
        End Property

    End Module
End Namespace
