Namespace Logger

    ''' <summary>
    ''' Severity of a log message, most severe first. A logger writes the messages whose level is
    ''' at or below its own; the aliases name the same severities.
    ''' </summary>
    Public Enum LogLevel
        Critical = 2
        CRIT = 2
        ERR_CRIT = 2
        [Error] = 3
        ERR = 3
        Exception = 3
        Warning = 4
        WARN = 4
        NOTICE = 5
        CONNECT = 5
        Informational = 6
        Info = 6
        Debug = 7
        INFO_PROGRESS_DETAIL = 7
    End Enum

End Namespace
