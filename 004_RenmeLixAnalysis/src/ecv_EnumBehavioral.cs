namespace RenmeLix.Analysis
{
    /// <summary>
    /// Specifies the type of events which have occured.
    /// ecv_IAnalysisEvents.OnEvent(...)
    /// ecv_IAnalysisEvents.UndoRedoOnExecuted(ArrayList& rArgList, int EventType) - if EventType == ecvDecisionTool, then the
    ///   first item in the list is of type ecv_vChild and lists the changed layer and then it stops, any other EventType can have 
    ///   any number of items
    /// </summary>
    ///

    public enum ecv_EventType
    {
        /// <summary>
        /// An unspecified event, usually what v4Minus events comming from ecv_helperEvents will return
        /// </summary>
        Other = 0,
        /// <summary>
        /// A new model component has been added to the analysis
        /// </summary>
        ComponentAdded = 1,
        /// <summary>
        /// Something has changed in the analysis but the component is still there with the same name
        /// </summary>
        ComponentChanged = 2,
        /// <summary>
        /// Something else was renamed, not yet implemented
        /// </summary>
        ComponentRenamed = 3,
        /// <summary>
        /// A component has been removed from the analysis
        /// </summary>
        ComponentRemoved = 4,
        /// <summary>
        /// Something has changed in the analysis but the component is still there with the same name
        /// </summary>
        ComponentUpdated = 5,
        /// <summary>
        /// Its value of 6 comes before AnalysisState = 7 and is set explicitly, as every member of
        /// this enum is. Do not reuse these numbers for new event types.
        /// </summary>
        EditState = 6,  // used in helperEvents in CV Analysis v4.x and earlier - fires if edit events have been
        // registered to the given component
        /// <summary>
        /// Arraylist is: ecv_EventHeartbeat, element#, numelements, startTime(String)
        /// ecv_EventHeartbeat, element#, numelements, endTime(String)
        /// </summary>
        AnalysisState = 7,  // used in helperEvents in CV Analysis v5.0 and early - fires on analysis changes; formula builder uses it
        // also fires on start- and end- of importing a report definition from another analysis
        /// <summary>
        /// Arraylist is: ecv_vChild (the child that changed)
        /// </summary>
        DecisionTool = 8,  // used in helperEvents, if you want to parse events oretain pixels, you must handle this,
        // if you don't want to retain these events you can ignore them
        /// <summary>
        /// Arraylist is: theException Ref(exception), componentType(ecv_FormulaCmpType), errorID(String), errorDescription(String), errorLocation(String), lineNum(int)
        /// </summary>
        Error = 9,
    }
 
    /// <summary>
    /// Specifies what form the user will see. Once opened the form essentially becomes dockable so it will 
    /// stay open until closed by the user.
    /// ecv_IMainApplication.OpenForm(ecv_Form form)
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_Form
    {
        /// <summary>
        /// Indicates that no form was specified (not used by Common Impacts v3.0)
        /// </summary>
        None = 0,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Assumption Controls</i> form 
        /// </summary>  
        AssumptionControl,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Indicators</i> form 
        /// </summary>
        Indicators,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Alerts</i> form 
        /// </summary>
        AlertsGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Assumptions</i> form 
        /// </summary>
        AssumptionsGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Attributes</i> form 
        /// </summary>
        AttributesGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Charts</i> form 
        /// </summary>
        ChartsGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Layers</i> form 
        /// </summary>
        LayersGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Indicators</i> form 
        /// </summary>
        IndicatorsGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Scenario Manager</i> form 
        /// </summary>
        ScenariosGrid,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Report Designer</i> form 
        /// </summary>
        Reports,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Alerts</i> form 
        /// </summary>
        Alerts,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Charts</i> form 
        /// </summary>
        Charts,
        /// <summary>
        /// Tells v5.0 to open the <i>CV Viewer</i> form 
        /// </summary>
        S360Tabs,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Economic Impacts Log</i> form 
        /// </summary>
        AnalysisLog,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Sticky Notes</i> form 
        /// </summary>
        StickyNotes,
        /// <summary>
        /// Tells Common Impacts v3.0 to open the <i>Analysis Diagram</i> form 
        /// </summary>
        AnalysisDiagram,
        /// <summary>
        /// The build-out setup form the Build-Out wizard asks for after Finish (007)
        /// </summary>
        BuildOutSetup
    }


    /// <summary>
    /// Identfies what an ecv_vError object should do when the user receives a message saying a formula error occurred
    /// ecv_vError.StatusReturned
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_FormulaErrorStatus
    {
        /// <summary>
        /// Tells Common Impacts v3.0 to just throw away the error and continue evaluating the formula
        /// </summary>
        Ignore = 0,
        /// <summary>
        /// Tells Common Impacts v3.0 to stop evaluating the formula
        /// </summary>
        Abort,
        /// <summary>
        /// Tells Common Impacts v3.0 to try evaluating the formula again
        /// </summary>
        Retry,
        /// <summary>
        /// Tells Common Impacts v3.0 to continue evaluating the formula and ignore all other errors
        /// </summary>
        IgnoreAll = 4
    }

    /// <summary>
    /// ecv_FormulaExecutionCondition is a set of bits used to indicate under which conditions an ecv_vFormula object
    /// should be evaluated.
    /// ecv_vFormula.ExecutionType
    /// ecv_vPixels.ExecutionType
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_FormulaExecutionCondition : uint
    {
        /// <summary>
        /// Indicates that the ecv_vFormula or ecv_vPixels object should never be evaluated
        /// </summary>
        None = 0u,

        /// <summary>
        /// Tells Common Impacts v3.0 to force evaluation of the formula or pixels when values are read from
        /// a results file
        /// </summary>
        Automatic = ecv_FormulaExecutionCondition.None + 1,

        /// <summary>
        /// Tells Common Impacts v3.0 to force evaluation of the formula or pixels always when values are read
        /// </summary>
        Forced = ecv_FormulaExecutionCondition.Automatic << 1,

        /// <summary>
        /// Tells Common Impacts v3.0 to force evaluation of the formula or pixels whenever the formula or pixels is
        /// changed
        /// </summary>
        FormulaChanged = ecv_FormulaExecutionCondition.Forced << 1,
        /// <summary>
        /// Sum of the three single-bit flags, 1 + 2 + 4 = 7. Because the parts are distinct bits,
        /// adding them gives the same value as OR-ing them, so a test with (cond &amp;
        /// AlwaysExecute) != 0 matches any of them.
        /// </summary>
        AlwaysExecute = ecv_FormulaExecutionCondition.Automatic +
                        ecv_FormulaExecutionCondition.Forced +
                        ecv_FormulaExecutionCondition.FormulaChanged
    }

    /// <summary>
    /// Identifies the state of the formula parser, useful for tracking what the parser is doing while it is 
    /// parsing a formula during runtime
    /// ecv_IFormula.ParseState
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_FormulaParserState
    {
        /// <summary>
        /// Indicates that the parser is not currently the parser is scanning one of the special character sequences like ""text"", {{ a comment }} or {a lookup}
        /// </summary>
        Default = 0,

        /// <summary>
        /// Indicates that the parser is currently scanning a string literal enclosed in two double quotes (e.g. ""text"")
        /// </summary>
        String = 1,

        /// <summary>
        /// Indicates that the parser is currently scanning a comment (e.g {{ a comment }})
        /// </summary>
        Comment = 2,

        /// <summary>
        /// Indicates that the parser is currently scanning a lookup (e.g. {lookup})
        /// </summary>
        Lookup = 4,

        /// <summary>
        /// Indicates that the parser is currently scanning a begin lookup token (e.g. {)
        /// </summary>
        BeginLookup = 8,

        /// <summary>
        /// Indicates that the parser has stopped tokenizing because the formula was poorly formed and unidentifiable or is done with the token list
        /// </summary>
        None = 16,

        /// <summary>
        /// Indicates that the parser is currently scanning a lookup (e.g. {select x from y})
        /// </summary>
        Select = 32
    }

    /// <summary>
    /// Specified the possible return types for a formula
    /// </summary>
    /// ecv_IFormula.ReturnType
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_FormulaReturnType
    {
        /// <summary>
        /// Object is 0, so it carries no bit and a mask test such as (type &amp; X) != 0 can never
        /// pick it out. Compare Object with equality instead.
        /// </summary>
        Object = 0,
        String = 1,
        Number = 2,
        Boolean = 4,
        /// <summary>
        /// Number + String + Boolean + Date = 2 + 1 + 4 + 32 = 39. Date is declared further down,
        /// which C# allows in constant expressions. Any change to one of these four members changes
        /// Value as well, so existing stored or compared values of 39 would stop matching.
        /// </summary>
        Value = ecv_FormulaReturnType.Number + ecv_FormulaReturnType.String + ecv_FormulaReturnType.Boolean + ecv_FormulaReturnType.Date, // DO NOT CHANGE!
        /// <summary>
        /// Shape, Cursor, Row, List and None each take their own power-of-two bit, so they never
        /// overlap the bits summed into Value.
        /// </summary>
        Shape = 8,
        Cursor = 16,
        Date = 32,
        // note : because row is returned as an unusual type (a cursor
        // can only be of type Value), we have created a Row type. I could
        // not find a way to return a list type from the database (always defaults
        // to a cursor). Hence, we did it ourselves.
        Row = 64,
        /// <summary>
        /// The next members follow the doubling pattern: List = 128 and None = 256. A new flag
        /// should take the next free bit, 512.
        /// </summary>
        List = 128,
        None = 256,
    }

    /// <summary>
    /// Once the formula is parsed each part of it is tokenized into one of these types
    /// ecv_IFormula.CurrentTokenType
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_FormulaTokenType
    {
        /// <summary>
        /// Indicates unknown or undefined token
        /// </summary>
        Unknown = 0,
        /// <summary>
        /// Indicates a token that is a string
        /// </summary>
        String,
        /// <summary>
        /// Indicates a token that is a number
        /// </summary>
        Number,
        /// <summary>
        /// Indicates a token is a valid crystal report function
        /// </summary>
        Function,
        /// <summary>
        /// Indicates a token that is a valid formula operator - binary, unary or ternary
        /// </summary>
        Operator,
        /// <summary>
        /// Indicates a token that is a comment
        /// </summary>
        Comment,
        /// <summary>
        /// Indicates a token that is a comma (i.e. ,)
        /// </summary>
        Comma,
        /// <summary>
        /// Indicates a token that is an error (i.e. null or empty string
        /// </summary>
        Error,
        /// <summary>
        /// Indicates a token that is a select (i.e. select x from y )
        /// </summary>
        Select,
        /// <summary>
        /// Indicates a token that is a lookup as in {assumption 1}
        /// </summary>
        Lookup,
        /// <summary>
        /// Indicates a token is defaulted - this is reserved currently
        /// </summary>
        Default,
        /// <summary>
        /// Indicates a token is white space
        /// </summary>
        WhiteSpace,         // During formula parsing it is possible to identify whitespace and not bound to either a numeric of string BUT it will bind it to definition of a reserved word, operator, etc.
        // Before the formula builder evolved to using the base formula parser, it had a need to keep  paentheses as a tokenization point
        // during the tokenization process. The token identifies the () found. I could not find another appropriate place to put this type
        // so I slipped it here as just another ecv_TokenEnum - see ecv_Formula::tokenize for use.
        OpenParen,
        CloseParen,
        Reserved,
        OpenLookup,
        CloseLookup,
        LookupOp
    }

    /// <summary>
    /// ecv_GeometryType is a set of bits used to indicate the type of a geometry.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_GeometryType
    {
        /// <summary>
        /// These values are plain codes and not bits. Polyline = 3 is equal to Point | MultiPoint,
        /// so mask tests give wrong answers for this type. Compare geometry types with equality.
        /// </summary>
        Point = 1,
        MultiPoint = 2,
        Polygon = 4,
        Polyline = 3,
        /// <summary>
        /// Null is 0, which is also the default value of an unset field of this enum type.
        /// </summary>
        Null = 0
    }

    /// <summary>
    /// Identifies what an ecv_PromptIndex object should do when an analysis is saved
    /// ecv_IPromptIndex
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_IndexPrompt
    {
        /// <summary>
        /// Tells Common Impacts v3.0 to use the user set value saved at the analysis level
        /// </summary>
        Analysis_Specific = 0,
        /// <summary>
        /// Tells Common Impacts v3.0 to delete the figdb before saving
        /// </summary>
        Yes,
        /// <summary>
        /// Tells Common Impacts v3.0 to save without deleting the fgdb
        /// </summary>
        No
    }

    /// <summary>
    /// Specifies why a lookup is invalid.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_InvalidLookupReason
    {
        /// <summary>
        /// Indicates that there is a syntax error in the lokup
        /// </summary>
        SyntaxError = 0,
        /// <summary>
        /// Indicates that the lookup exists but the analysis is not integrated with a map
        /// </summary>
        LayerMissing,
        /// <summary>
        /// Indicates that the documented type doesn't match the target type.
        /// </summary>
        LookupType,
    }

    /// <summary>
    /// This enum has no ComVisible attribute. AdvancedTools is implicitly 1 and Allocator5 is set
    /// to 4, so the values 2 and 3 are left unused.
    /// </summary>
    public enum ecv_LicenseModule
    {
        /// <summary>
        /// used for base product
        /// </summary>
        None = 0,
        /// <summary>
        /// Used for the Advanced Tools extension in 4.x and 5.x
        /// </summary>
        AdvancedTools,
        /// <summary>
        /// Used for the Allocator 5.0
        /// </summary>
        Allocator5 = 4
    }

    /// <summary>
    /// ecv_LicenseResult is set of error codes returned from the license manager
    /// it comes from lserror.h
    /// </summary>
    /// <remarks>Values and meanings based on TrueCode ver 4.4)</remarks>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_LicenseResult
    {
        /// <summary>
        /// PP_FAILURE is 0 and PP_SUCCESS is 1, so a zero or nonzero test is not the same as a
        /// success test; compare against PP_SUCCESS. The codes from here are numbered to match the
        /// license manager's codes, so do not renumber them.
        /// </summary>
        PP_FAILURE = 0,
        PP_SUCCESS = 1,
        ERR_INVALID_ATTRIBUTES = 2,
        ERR_CANNOT_CHANGE_ATTRIBS = 3,
        ERR_HFILE_ERROR = 4,
        ERR_CANNOT_WRITE_FILE = 5,
        ERR_CANNOT_CLOSE_FILE = 6,
        ERR_CANNOT_OPEN_FILE = 7,
        ERR_CANNOT_READ_FILE = 8,
        ERR_CANNOT_CREATE_FILE = 9,
        ERR_CANNOT_DELETE_FILE = 10,
        ERR_FILE_WAS_CREATED = 11,
        ERR_INVALID_PASSWORD = 12,
        ERR_WRONG_PASSWORD = 13,
        ERR_INCORRECT_PARAMETERS = 14,
        ERR_FILE_MISSING = 15,
        ERR_MEMORY_ALLOCATION = 16,
        ERR_MEMORY_FREE = 17,
        ERR_MEMORY_LOCK = 18,
        ERR_SLOT_NUM_INVALID = 19,
        ERR_SLOT_EMPTY = 20,
        ERR_SLOTS_FULL = 21,
        ERR_SLOT_ALREADY_ASSIGNED = 22,
        ERR_NET_LIC_FULL = 23,
        ERR_COMPNO_NOT_FOUND = 24,
        ERR_VAR_NO_INVALID = 25,
        ERR_SOFT_EXPIRATION = 26,
        ERR_EXPTYPE_INVALID = 27,
        ERR_EXP_DATE_EMPTY = 28,
        ERR_STRING_TOO_LONG = 29,
        ERR_CURRENT_DATE_OLDER = 30,
        ERR_CANNOT_LOCK_FILE = 31,
        ERR_WRONG_LF_VERSION = 32,
        ERR_CORRUPT_LICENSE_FILE = 33,
        ERR_SEM_FILE_LOCKED = 34,
        ERR_CORRUPT_CONTROL_FILE = 35,
        ERR_WRONG_CF_SERIAL_NUM = 36,
        ERR_LF_LOCKED = 37,
        ERR_LF_CHECKSUM_INVALID = 38,
        ERR_NOT_APPLICABLE = 39,
        ERR_NOT_IMPLEMENTED_YET = 40,
        ERR_FILE_EXISTS = 41,
        ERR_REGISTRY_OPEN = 42,
        ERR_REGISTRY_QUERY = 43,
        ERR_REGISTRY_CLOSE = 44,
        ERR_REGISTRY_READ = 45,
        ERR_REGISTRY_SET = 46,
        ERR_CBOX_NOT_PRESENT = 47,
        ERR_CBOX_WRONG_TYPE = 48,
        ERR_CBOX_READ_RAM1_ERROR = 49,
        ERR_CBOX_READ_RAM2_ERROR = 50,
        ERR_CBOX_WRITE_RAM1_ERROR = 51,
        ERR_CBOX_WRITE_RAM2_ERROR = 52,
        ERR_CBOX_ID1_ERROR = 53,
        ERR_CBOX_ID2_ERROR = 54,
        ERR_CBOX_ID3_ERROR = 55,
        ERR_VAR_NOT_AVAILABLE = 56,
        ERR_DEMO_HAS_EXPIRED = 57,
        ERR_WINSOCK_STARTUP_ERROR = 58,
        ERR_WINSOCK_CANNOT_RESOLVE_HOST = 59,
        ERR_WINSOCK_CANNOT_CREATE_SOCKET = 60,
        ERR_WINSOCK_CANNOT_CONNECT_TO_SERVER = 61,
        ERR_WINSOCK_CANNOT_SEND_DATA = 62,
        ERR_WINSOCK_CANNOT_READ_DATA = 63,
        ERR_NO_MORE_SOFTWARE_KEYS_AVAILABLE = 64,
        ERR_INVALID_SERVER_RESPONSE = 65,
        ERR_CANNOT_ALLOCATE_MEMORY = 66,
        ERR_WINSOCK_CANNOT_RESOLVE_PROXY = 67,
        ERR_ALIAS_FILE_DOES_NOT_MATCH = 68,
        ERR_INVALID_CODE_ENTERED = 69,
        ERR_INVALID_REGKEY2_ENTERED = 70,
        /// <summary>
        /// This is the only negative code. The numbers jump from 70 to 100, and 113 is not
        /// assigned, so code that checks these results should not assume the values form a
        /// continuous range.
        /// </summary>
        ERR_INVALID_REGCODE = -1,
        ERR_MISSING_REGKEY = 100,
        ERR_DIRECTORY_MISSING = 101,
        ERR_MUST_ACTIVATE_LOCAL = 102,
        ERR_FILE_HAS_BEEN_MOVED = 103,
        ERR_SINGLE_USER_LICENSE_FULL = 104,
        ERR_USB_KEY_NOT_FOUND = 105,
        ERR_INCORRECT_USB_KEY = 106,
        ERR_LICENSE_SERVER_NOT_FOUND = 107,
        ERR_LICENSE_SERVER_REFUSED_CONNECTION = 108,
        ERR_NO_LICENSES_AVAILABLE = 109,
        ERR_LICENSE_SERVER_INTERNAL_ERROR = 110,
        ERR_LICENSE_SERVER_INVALID_LICENSE = 111,
        ERR_TOOL_NO_LICENSE = 112,
        ERR_WRONG_ASSEMBLY_VERSION = 114,
    }
    /// <summary>
    /// Indicates the kind of license under which the product is running.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_LicenseType
    {
        /// <summary>
        /// Indicates Single Seat
        /// </summary>
        SingleSeat = 0,
        /// <summary>
        /// Indicates Network Client
        /// </summary>
        NetworkClient = 1,
        /// <summary>
        /// Indicates Floating Client
        /// </summary>
        FloatingClient = 2,
        /// <summary>
        /// Indicates Network Server
        /// </summary>
        NetworkServer = 3,
        /// <summary>
        /// Indicates Volume
        /// </summary>
        Volume = 4,
        /// <summary>
        /// Indicates Trial
        /// </summary>
        Trial = 5,
        /// <summary>
        /// Indicates Unknown
        /// </summary>
        Unknown = 6
    }

    /// <summary>
    /// ecv_LinkType specifies one of two types of formula/indicator/chart/datasets links to retrieve in an Analysis, or alternatively that all types of formula/indicator/chart/datasets links should be retrieved.
    /// </summary>
    /// <remarks>UPDATE created for version 2.0</remarks>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_LinkType
    {
        /// <summary>
        /// Inidcates that all types of links (Precedents and Dependents) should be retrieved from an analysis.
        /// </summary>
        All = 0,
        /// <summary>
        /// Caused a "ecv_FromLink" to be returned
        /// </summary>
        Precedents,
        /// <summary>
        /// Caused a "ecv_ToLink" to be returned
        /// </summary>
        Dependents
    }

    /// <summary>
    /// Members are numbered from 0 in the order they are declared. Add new members only at the end
    /// so that existing numeric values keep their meaning.
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_LookupType
    {
        /// <summary>
        /// Indicates that this is an ecv_vAssumption object
        /// </summary>
        Assumption = 0,
        /// <summary>
        /// Indicates that this is an ecv_vAttribute object
        /// </summary>
        Attribute,
        /// <summary>
        /// Indicates that this is an ecv_vIndicator object
        /// </summary>
        Indicator,
        /// <summary>
        /// Indicates that this is an ecv_vLayer object
        /// </summary>
        Layer,
        /// <summary>
        /// Indicates that this is an ecv_vConversion
        /// </summary>
        Conversion,
        /// <summary>
        /// Indicates that this is an ecv_vError object
        /// </summary>
        Error
    }
    /// <summary>
    /// Error reasons sent with the AnalysisIOError event. They may also be used
    /// externally whenever a file name or location IO error occurs, so that FilePath 
    /// objects can uniformly assess problems.
    /// </summary>
    public enum ecv_NameValidationErrorTypes
    {
        /// <summary>
        /// No error found when full name is checked
        /// </summary>
        cvNoError,
        /// <summary>
        /// Error occurred because name is a SQL reserved word
        /// </summary>
        cvSQLReservedWord,
        /// <summary>
        /// Error occurred because name has invalid characters
        /// </summary>
        cvInvalidCharacter,
        /// <summary>
        /// Error occurred because name is a duplicate name
        /// </summary>
        cvDuplicate,
        /// <summary>
        /// Error occurred because name was too long
        /// </summary>
        cvInvalidLength,
    } ;
    /// <summary>
    /// ecv_NewAnalysisMethod specifies was can be called to create a new analysis. It is called with IMainApplication.CreateNewAnalysis.
    /// </summary>
    /// <remarks></remarks>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_NewAnalysisMethod
    {
        /// <summary>
        /// Indicates in IMainApplication.NewAnalysis that the final analysis should use all current info in ActiveTemplate
        /// </summary>
        UseCurrentMap = 1,
        /// <summary>
        /// Indicates in IMainApplication.NewAnalysis that the final analysis should be null except for what the user is adding in the type dialog
        /// </summary>
        NewBlank,
        /// <summary>
        /// Indicates in IMainApplication.NewAnalysis that the final analysis should be the source analysis specified by the view, geodb and analysis
        /// </summary>
        CopyFromAnalysis,
        /// <summary>
        /// Indicates in IMainApplication.NewAnalysis that the final analysis should be the source mmd specified by the view, geodb and analysis"
        /// </summary>
        CopyFromMapDoc,
        /// <summary>
        /// Indicates in IMainApplication.NewAnalysis that the final analysis should be an import from a version 1.3 analysis
        /// </summary>
        ImportFrom1_3
    } ;

    /// <summary>
    /// ecv_OperatorType is a set of bits used to indicate the context matching when parsing an operator token
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_OperatorType
    {
        /// <summary>
        /// Value is implicitly 1 and Dyadic is implicitly 2. Together with 4, 8 and 16 every
        /// nonzero member is a separate bit and they can be combined. All = 0 sets no bit, so a
        /// mask test cannot find it; compare it with equality.
        /// </summary>
        All = 0,
        Value,
        Dyadic,
        Function = 4,
        Enclosing = 8,
        DontParseArguments = 16
    }

    /// <summary>
    /// Identifies what an ecv_vRange object is to listen for as a set that is to be limited to two of the possible types
    /// ecv_vRange
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_RangeType
    {
        /// <summary>
        /// Tells Common Impacts v3.0 to collect and limit all items in a set
        /// </summary>
        Continuous = 0,
        /// <summary>
        /// Tells Common Impacts v3.0 to limit the set to only the items in the end points of two an ecv_vChoiceNumber sets.
        /// </summary>
        ChoiceNumber,
        /// <summary>
        /// Tells Common Impacts v3.0 to limit the set to the one item at either of the end points of two an ecv_vChoiceString sets.
        /// </summary>
        ChoiceString,
        /// <summary>
        /// Tells Common Impacts v3.0 to limit the set to one of the two Boolean states (TRUE|FALSE) at either of the end points of an ecv_vChoiceBoolean set.
        /// </summary>
        ChoiceBoolean
    }

    /// <summary>
    /// Identifies the type of a report so that report contents and behavior can be determined.
    /// UPDATE: For version 2.1
    /// </summary>
    public enum ecv_ReportType
    {
        /// <summary>
        /// Report types are numbered from 0 in the order they are declared. Insert new types only
        /// at the end, otherwise stored numeric values will point to a different report type.
        /// </summary>
        ScenarioDetail = 0,
        AnalysisSummary,
        FileDependency,
        CommonImpactsResults,
        WebShots,
        BuildOutResults,
        AllocatorResults
    }

    /// <summary>
    /// Identifies what an ecv_PromptSave object should do when an analysis is saved
    /// ecv_IPromptSave
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_SaveAnalysis
    {
        /// <summary>
        /// State has never been set
        /// </summary>
        NoState = -1,
        /// <summary>
        /// Indicates a save of the analysis file should occur when the analysis is saved
        /// </summary>
        Saved = 0,
        /// <summary>
        /// Indicates that no analysis file should be written when the analysis is saved
        /// </summary>
        DontSave = 1,
        /// <summary>
        /// Indicates that the analysis should not be saved when an analysis is closed (or user exits an analysis). Selecting this option cancels the save.
        /// </summary>
        Cancel = 2,
        /// <summary>
        /// Its value is 3, one past Cancel. The name suggests it is the DontSave option combined
        /// with deleting indexes, which matches the ecv_IndexPrompt Yes choice.
        /// </summary>
        DontSaveDeleteIndexes = 3,
        /// <summary>
        /// Used (only) to stop the program from complaining with an error message that the object already exists.
        /// </summary>  
        NoAction = 4
    }

    /// <summary>
    /// Specifies what parts of an analysis are to be saved.  Typically, ecv_SaveAnalysisTable is used ot call IAnalysis.Save.
    /// </summary>
    /// UPDATE: The following were added and/or changed in version 5.0:
    /// * ecv_saveTransformFunctions was added
    /// * ecv_saveTools was added
    /// * ecv_saveReports was added
    /// UPDATE: The following enums were added for 3.0.
    /// * ecv_saveExtendedProperties         
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_SaveObject : uint
    {
        /// <summary>
        /// Each part of the analysis takes one bit, so any selection of parts can be OR-ed into one
        /// value. Bits 4096 and above are unused for now.
        /// </summary>
        Datasets = 1u,
        Assumptions = 2u,
        Indicators = 4u,
        Charts = 8u,
        Alerts = 16u,
        ViewStates = 32u,
        Categories = 64u,
        Reports = 128u,
        Links = 256u,
        ExtendedProperties = 512u,
        Tools = 1024u,
        Scenarios = 2048u,
        /// <summary>
        /// All is 0xFFFFFFFF, every bit of the uint. It therefore still covers any bit added later
        /// without needing to be updated.
        /// </summary>
        All = 4294967295u
    }

    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_ScriptParameterType
    {
        /// <summary>
        /// This enum has no explicit values, so the members run from String = 0 to Object = 5.
        /// </summary>
        String,
        Number,
        Boolean,
        Layer,
        Field,
        Object
    }

    /// <summary>
    ///The outcome of a map refresh 
    /// IRefreshMgr/* */
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    [System.Runtime.InteropServices.GuidAttribute("297E0478-2C7A-49c4-A5B9-F8BE0C6F9B3B")]
    public enum ecv_UpdateResult
    {
        /// <summary>
        /// Succeeded is 0, which is also the default value of the type. An unset result therefore
        /// reads the same as a successful one.
        /// </summary>
        Succeeded,
        Failed,
        Cancelled
    }

    /// <summary>
    /// Indicates the type of workspace (a.k.a. datasource).
    /// </summary>
    [System.Runtime.InteropServices.ComVisible(true)]
    public enum ecv_WorkspaceType
    {
        /// <summary>
        /// Indicates some as-of-yet cannot guess type
        /// </summary>
        Unknown = 0,
        /// <summary>
        /// Indicates ESRI shapefile
        /// </summary>
        Shapefile,
        /// <summary>
        /// Indicates ESRI AE Coverage
        /// </summary>
        Coverage,
        /// <summary>
        /// Indicates Coverage shared via PublicCoverage (PC)
        /// </summary>
        PCCoverage,
        /// <summary>
        /// Indicates PersonalGeodatabase
        /// </summary>
        PGDB,
        /// <summary>
        /// indicates an SDE (Spatial Database Engine) connection must be created
        /// </summary>
        SDE,
        /// <summary>
        /// Indicates based on an OLE-DB connection
        /// </summary>
        OLEDB,
        /// <summary>
        /// Indicates that the data is from a GeoTiff.
        /// </summary>
        Raster,
        /// <summary>
        /// TIN is implicitly 8. Every workspace type after this one gets its number from its
        /// position, so adding or reordering entries shifts all the later values.
        /// </summary>
        TIN,
        /// <summary>
        /// Indicates that the workspace is a CAD data set
        /// </summary>
        CAD,
        /// <summary>
        /// IMS is 10. The types that follow run from Text = 11 to InternetLyr = 20.
        /// </summary>
        IMS,
        /// <summary>
        /// Indicates that the workspace is a text data set
        /// </summary>
        Text,
        /// <summary>
        /// These later types carry no summary comment. Their values go on counting up by one from
        /// Text.
        /// </summary>
        NetworkAnalysis,
        FileGDB,
        AGS,
        WMS,
        WCS,
        InternetLyr
    }


}
