Namespace Logger

    ''' <summary>
    ''' Receives messages from AppLogger; each logger writes the messages at or below its level.
    ''' </summary>
    Public MustInherit Class LoggerBase

        Public ReadOnly Property Level As LogLevel

        Protected Sub New(Level As LogLevel)
            Me.Level = Level
        End Sub

        Public MustOverride Sub Write(Level As LogLevel, Message As String)

        ''' <summary>
        ''' Loggers of the same kind and level are equal, so Remove takes out the one that was
        ''' added with that level.
        ''' </summary>
        Public Overrides Function Equals(obj As Object) As Boolean
            Return obj IsNot Nothing AndAlso obj.GetType() Is Me.GetType() AndAlso CType(obj, LoggerBase).Level = Level
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return GetType(LoggerBase).GetHashCode() Xor Level
        End Function

    End Class

    ''' <summary>
    ''' Writes each message as one line to a daily log file in the user's application data folder.
    ''' </summary>
    Public Class FileLogger : Inherits LoggerBase

        Private Shared ReadOnly FileLock As New Object

        Public Sub New(Level As LogLevel)
            MyBase.New(Level)
        End Sub

        Public Shared ReadOnly Property LogFolder As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "RenleTro", "Logs")
            End Get
        End Property

        Public ReadOnly Property FileName As String
            Get
                Dim app As String = If(Reflection.Assembly.GetEntryAssembly()?.GetName().Name, "RenleTro")
                Return IO.Path.Combine(LogFolder, app & "_" & DateTime.Now.ToString("yyyyMMdd") & ".log")
            End Get
        End Property

        Public Overrides Sub Write(Level As LogLevel, Message As String)
            SyncLock FileLock
                IO.Directory.CreateDirectory(LogFolder)
                IO.File.AppendAllText(FileName, String.Format("{0:yyyy-MM-dd HH:mm:ss.fff} [{1}] {2}{3}", DateTime.Now, Level, Message, Environment.NewLine))
            End SyncLock
        End Sub

    End Class

    ''' <summary>
    ''' The application-wide log: messages go to every added logger whose level admits them.
    ''' </summary>
    Public NotInheritable Class AppLogger

        Private Shared ReadOnly Loggers As New List(Of LoggerBase)

        ''' <summary>
        ''' Takes the place of the logger of the same kind, so each message is written once, at
        ''' the level last added.
        ''' </summary>
        Public Shared Sub Add(Logger As LoggerBase)
            SyncLock Loggers
                Loggers.RemoveAll(Function(l) l.GetType() Is Logger.GetType())
                Loggers.Add(Logger)
            End SyncLock
        End Sub

        Public Shared Sub Remove(Logger As LoggerBase)
            SyncLock Loggers
                Loggers.Remove(Logger)
            End SyncLock
        End Sub

        Public Shared Sub LogMsg(Level As LogLevel, Format As String, ParamArray Args() As Object)
            Write(Level, Format, Args, False)
        End Sub

        ''' <summary>
        ''' Written by every logger, whatever its level.
        ''' </summary>
        Public Shared Sub LogMsgUncond(Level As LogLevel, Format As String, ParamArray Args() As Object)
            Write(Level, Format, Args, True)
        End Sub

        ''' <summary>
        ''' Text whose braces are not placeholders for the arguments is kept as it is, with the
        ''' arguments appended.
        ''' </summary>
        Public Shared Function FormatMessage(Format As String, Args() As Object) As String
            If Args Is Nothing OrElse Args.Length = 0 Then Return Format
            Try
                Return String.Format(Format, Args)
            Catch ex As FormatException
                Return Format & " " & String.Join(" ", Args)
            End Try
        End Function

        Private Shared Sub Write(Level As LogLevel, Format As String, Args() As Object, Always As Boolean)
            Dim targets As LoggerBase()
            SyncLock Loggers
                targets = Loggers.Where(Function(l) Always OrElse Level <= l.Level).ToArray()
            End SyncLock
            If targets.Length = 0 Then Return
            Dim text As String = FormatMessage(Format, Args)
            For Each target In targets
                Try
                    target.Write(Level, text)
                Catch ex As Exception
                    Trace.WriteLine(text)
                End Try
            Next
        End Sub

    End Class

    ''' <summary>
    ''' The operator-level activity record: one time-stamped line per event in its own file.
    ''' </summary>
    Public NotInheritable Class ActivityLogger

        Private Shared ReadOnly FileLock As New Object

        Public Shared Sub Log(Message As String)
            Try
                SyncLock FileLock
                    IO.Directory.CreateDirectory(FileLogger.LogFolder)
                    IO.File.AppendAllText(IO.Path.Combine(FileLogger.LogFolder, "Activity_" & DateTime.Now.ToString("yyyyMMdd") & ".log"),
                                          DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") & " " & Message & Environment.NewLine)
                End SyncLock
            Catch ex As Exception
                Trace.WriteLine(Message)
            End Try
        End Sub

    End Class

End Namespace
