''' <summary>
''' Outcome codes; MailHelper sets only SUCCESS or FAILED.
''' </summary>
Public Enum RESULTTYPE
    SUCCESS
    [FAILED]
    NOPROCESS
    EMPTY
End Enum
