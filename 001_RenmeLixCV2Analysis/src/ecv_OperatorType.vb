Public Enum ecv_OperatorType

    ''' <summary>
    ''' The other members are powers of two so they can be combined. All is 0, meaning no bit is
    ''' set.
    ''' </summary>
    All = 0
    Value = 1
    Dyadic = 2
    [Function] = 4
    Enclosing = 8
    DontParseArguments = 16
    ''' <summary>
    ''' The list and lookup brackets: enclosing, with a bit of their own.
    ''' </summary>
    ListBrace = Enclosing Or 32

End Enum
