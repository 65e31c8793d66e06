Imports System.IO

''' <summary>
''' Executa a tarefa de registar logs de aplicação. Suporta Windows 7, Windows 10
''' e Windows XP desde que criada a instância de WinLogger com o nome da Eventlog, 
''' neste caso "velvovoNextTrace", que é também o nome do ficheiro para os logs. Se 
''' necessário aumentar o tamanho máximo do Eventlog no Gestos do Windows passando
''' de 512kB para por exemplo 4MB
''' </summary>
''' <remarks></remarks>
Public Class WinLogger
    ''' <summary>
    ''' Default log name, used both as the event log name and as the base of the fallback text file
    ''' name.
    ''' </summary>
    Private Const cLogFileName As String = "velvovoNextTrace"
    Private mLogFileName As String = ""
    Private mLogAppName As String = ""
    ''' <summary>
    ''' Set when the event source check or creation throws; from then on every write from this
    ''' instance goes to the text file instead of the event log.
    ''' </summary>
    Private mOnVelvovoFile As Boolean = False

    ''' <summary>
    ''' Folder prefix for the fallback file, joined directly before the file name with no separator
    ''' added, so a directory needs its trailing separator; left unset, the file name is relative to
    ''' the current directory.
    ''' </summary>
    Private mPercursoLog As String
    Property PercursoLog() As String
        Get
            Return mPercursoLog
        End Get
        Set(value As String)
            mPercursoLog = value
        End Set
    End Property

    ''' <summary>
    ''' Cria um evento de log assumindo o nome de ficheiro predefinido: xxx.TXT
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        mLogFileName = cLogFileName
        mLogAppName = "Gestão Armazens"
        ' SourceExists and CreateEventSource can throw, for example without rights to read or
        ' register sources; any exception switches this instance to file logging.
        Try
            If Not (EventLog.SourceExists(mLogAppName)) Then
                ' Binds the source to the log named by mLogFileName, so entries written under this
                ' source land in that log.
                EventLog.CreateEventSource(mLogAppName, mLogFileName)
            End If
        Catch ex As Exception
            mOnVelvovoFile = True
        End Try
    End Sub

    ''' <summary>
    ''' Cria um evento de log na aplicação passada como parametro. Se não existir grava no ficheiro
    ''' com o nome da aplicação.log
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New(ByVal LogName As String)
        mLogFileName = cLogFileName
        mLogAppName = "Gestão Armazens"
        ' Same source setup and file fallback as the parameterless constructor.
        Try
            If Not (EventLog.SourceExists(mLogAppName)) Then
                EventLog.CreateEventSource(mLogAppName, mLogFileName)
            End If
        Catch ex As Exception
            mOnVelvovoFile = True
        End Try
    End Sub

    Public Sub LogInfo(ByVal ex As Exception, ByVal Escreve As Boolean)
        If Escreve Then
            Try
                ' Frame 0 is where the exception was thrown; file name and line only come back
                ' when debug symbols are available, otherwise Nothing and 0.
                Dim stack As StackTrace = New StackTrace(ex, True)
                Dim NomeFicheiro As String = stack.GetFrame(0).GetFileName()
                Dim NumLinha As Integer = stack.GetFrame(0).GetFileLineNumber()
                Info("Erro em: " + NomeFicheiro + " Linha:" + NumLinha.ToString + " Descrição: " + ex.Message)
            Catch exc As Exception
                ' Reached when the trace cannot be read, for example an exception never thrown has
                ' no frame 0, so only the message is logged.
                Info(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Escreve gates all writing; callers pass a condition such as a debug-level check so nothing
    ''' is written when it is False.
    ''' </summary>
    Public Sub LogInfo(ByVal message As String, ByVal Escreve As Boolean)
        If Escreve Then
            Try
                Info(message)
            Catch exc As Exception
                ' Info only throws on the file path, since event log errors are swallowed there;
                ' this retry then logs the I/O error's own message and can throw again.
                Info(exc.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Event log write errors are ignored silently, while file errors in the branch below reach the
    ''' caller.
    ''' </summary>
    Public Sub LogInfo(ByVal info As Object, ByVal type As EventLogEntryType, ByVal eventID As Integer, ByVal Escreve As Boolean)
        If Escreve Then
            If Not mOnVelvovoFile Then
                Try
                    Dim Registo As New EventLog
                    Registo.Source = mLogAppName
                    Registo.WriteEntry(info.ToString(), type, eventID)
                Catch ex As Exception
                End Try
            Else
                Dim stream As FileStream = Nothing
                ' A new file is created when missing; otherwise it is opened in append mode so
                ' earlier lines are kept.
                If Not (File.Exists(mPercursoLog & mLogFileName & ".TXT")) Then
                    stream = File.Create(mPercursoLog & mLogFileName & ".TXT")
                Else
                    stream = New FileStream(mPercursoLog & mLogFileName & ".TXT", FileMode.Append, FileAccess.Write)
                End If
                Dim LoggerEvent As New StreamWriter(stream)
                ' Each line is prefixed with the current local time in the culture's default
                ' format.
                LoggerEvent.WriteLine(Date.Now & " " & info.ToString)
                ' Closing the writer flushes its buffer and also closes the underlying stream.
                LoggerEvent.Close()
                stream.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' String overload, chosen by VB over the Object one for string arguments, with identical
    ''' behaviour.
    ''' </summary>
    Public Sub LogInfo(ByVal info As String, ByVal type As EventLogEntryType, ByVal eventID As Integer, ByVal Escreve As Boolean)
        If Escreve Then
            If Not mOnVelvovoFile Then
                Try
                    Dim Registo As New EventLog
                    Registo.Source = mLogAppName
                    Registo.WriteEntry(info, type, eventID)
                Catch ex As Exception
                End Try
            Else
                Dim stream As FileStream = Nothing
                If Not (File.Exists(mPercursoLog & mLogFileName & ".TXT")) Then
                    stream = File.Create(mPercursoLog & mLogFileName & ".TXT")
                Else
                    stream = New FileStream(mPercursoLog & mLogFileName & ".TXT", FileMode.Append, FileAccess.Write)
                End If
                Dim LoggerEvent As New StreamWriter(stream)
                LoggerEvent.WriteLine(Date.Now & " " & info.ToString)
                LoggerEvent.Close()
                stream.Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Common writer for the two-argument LogInfo overloads, always using the Information entry
    ''' type.
    ''' </summary>
    Private Sub Info(ByVal info As Object)
        If Not mOnVelvovoFile Then
            Try
                Dim Registo As New EventLog
                Registo.Source = mLogAppName
                Registo.WriteEntry(info.ToString(), EventLogEntryType.Information)
            Catch ex As Exception
            End Try
        Else
            Dim stream As FileStream = Nothing
            If Not (File.Exists(mPercursoLog & mLogFileName & ".TXT")) Then
                stream = File.Create(mPercursoLog & mLogFileName & ".TXT")
            Else
                stream = New FileStream(mPercursoLog & mLogFileName & ".TXT", FileMode.Append, FileAccess.Write)
            End If
            Dim LoggerEvent As New StreamWriter(stream)
            LoggerEvent.WriteLine(Date.Now & " " & info.ToString)
            LoggerEvent.Close()
            stream.Close()
        End If
    End Sub

    ''' <summary>
    ''' Log levels with fixed values; the decision to write is made by callers through the Escreve
    ''' flag.
    ''' </summary>
    Public Enum EnumTipoLog
        EmErro = 0
        EmDebug = 1
    End Enum

    ''' <summary>
    ''' Event ids for LogInfo.
    ''' </summary>
    Public Enum LogEvent
        ''' <summary>
        ''' Event ids meant for the eventID argument of LogInfo.
        ''' </summary>
        General = 0
        Errorinternal = 1
    End Enum
End Class
