Imports System.Diagnostics
Imports AlleVia.Common

Namespace Base
    ''' <summary>
    ''' Where messages and errors go. This class shows nothing and keeps nothing; the derived log
    ''' managers decide (dialog, memory, exception, nothing).
    ''' </summary>
    Public Class LogMan
        <Flags>
        Public Enum LOG_MODE
            DLG = 1
            FORM = 2
            ADD = 4
            OK = 8
            ALL = DLG Or FORM Or ADD Or OK
            LOG_ALL = ALL
            ForAll = ALL
            NEW_PARTTYPE = 16
            NEW_VARIANT = 32
        End Enum

        ''' <summary>Application name, the caption of every message.</summary>
        Public Shared strApp As String = "SMAP"
        ''' <summary>Language messages are given in; Empty means the database language.</summary>
        Public FilterLang As Language = Language.Empty

        Public Overridable Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
            Return DefaultResult(ls)
        End Function

        ''' <summary>An exception as a critical message; MultiLangException texts come in FilterLang.</summary>
        Public Overridable Function Log(ByVal ex As Exception, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL) As MsgBoxResult
            Return Log(ex.Message, MsgBoxStyle.Critical, lmFilter, ex.ToString)
        End Function

        ''' <summary>What a message would answer when nobody is asked: the first button.</summary>
        Protected Shared Function DefaultResult(ByVal ls As MsgBoxStyle) As MsgBoxResult
            Select Case ls And &H7
                Case MsgBoxStyle.OkCancel : Return MsgBoxResult.Ok
                Case MsgBoxStyle.AbortRetryIgnore : Return MsgBoxResult.Abort
                Case MsgBoxStyle.YesNoCancel, MsgBoxStyle.YesNo : Return MsgBoxResult.Yes
                Case MsgBoxStyle.RetryCancel : Return MsgBoxResult.Retry
                Case Else : Return MsgBoxResult.Ok
            End Select
        End Function
    End Class

    ''' <summary>Shows each message in a message box when the mode asks for a dialog or form.</summary>
    Public Class MessageLogMan
        Inherits LogMan
        Private ReadOnly m_ShowDetails As Boolean

        ''' <param name="bShowDetails">The long text (e.g. the stack) follows the message.</param>
        Public Sub New(Optional ByVal bShowDetails As Boolean = False)
            m_ShowDetails = bShowDetails
        End Sub

        Public Overrides Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
            If (lmFilter And (LOG_MODE.DLG Or LOG_MODE.FORM)) = 0 Then Return DefaultResult(ls)
            Dim s As String = txt
            If m_ShowDetails AndAlso Not String.IsNullOrEmpty(txtLong) AndAlso txtLong <> txt Then s &= vbCrLf & vbCrLf & txtLong
            Return MsgBox(s, ls, strApp)
        End Function
    End Class

    ''' <summary>Drops every message; with bThrow an exception is thrown on instead.</summary>
    Public Class EmptyLogMan
        Inherits LogMan
        Private ReadOnly m_Throw As Boolean

        Public Sub New(Optional ByVal bThrow As Boolean = False)
            m_Throw = bThrow
        End Sub

        Public Overrides Function Log(ByVal ex As Exception, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL) As MsgBoxResult
            If m_Throw Then Throw ex
            Return MsgBoxResult.Ok
        End Function
    End Class

    ''' <summary>Keeps the messages; ToString gives them one a line.</summary>
    Public Class MemoryLogMan
        Inherits LogMan
        Public ReadOnly Messages As New List(Of String)

        Public Overrides Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
            Messages.Add(txt)
            Return DefaultResult(ls)
        End Function

        Public ReadOnly Property Count As Integer
            Get
                Return Messages.Count
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return String.Join(vbCrLf, Messages.ToArray)
        End Function
    End Class

    ''' <summary>Turns every message into an exception for the caller to handle.</summary>
    Public Class ExceptionLogMan
        Inherits LogMan

        Public Overrides Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
            Throw New ApplicationException(txt)
        End Function

        Public Overrides Function Log(ByVal ex As Exception, Optional ByVal lmFilter As LOG_MODE = LOG_MODE.ALL) As MsgBoxResult
            Throw ex
        End Function
    End Class

    ''' <summary>
    ''' Base of classes that report through the one log manager the program sets (lm). While none
    ''' is set, errors go to the error log file.
    ''' </summary>
    Public Class SharedLogBase
        Public Shared lm As LogMan

        Public Shared Function Log(ByVal ex As Exception, Optional ByVal lmFilter As LogMan.LOG_MODE = LogMan.LOG_MODE.ALL) As MsgBoxResult
            Return LogTo(lm, ex, lmFilter)
        End Function

        Public Shared Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LogMan.LOG_MODE = LogMan.LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
            Return LogTo(lm, txt, ls, lmFilter, txtLong)
        End Function

        Friend Shared Function LogTo(ByVal target As LogMan, ByVal ex As Exception, ByVal lmFilter As LogMan.LOG_MODE) As MsgBoxResult
            If target IsNot Nothing Then Return target.Log(ex, lmFilter)
            ErrorLog.DefaultLog(ex.ToString, ErrorLog.LogType.Error)
            Return MsgBoxResult.Ok
        End Function

        Friend Shared Function LogTo(ByVal target As LogMan, ByVal txt As String, ByVal ls As MsgBoxStyle, ByVal lmFilter As LogMan.LOG_MODE, ByVal txtLong As String) As MsgBoxResult
            If target IsNot Nothing Then Return target.Log(txt, ls, lmFilter, txtLong)
            ErrorLog.DefaultLog(If(txtLong, txt), ErrorLog.LogType.Error)
            Return MsgBoxResult.Ok
        End Function
    End Class

    ''' <summary>Base of classes with their own log manager; unset, the shared one is used.</summary>
    Public Class LogBase
        Private m_lm As LogMan

        Public Property lm As LogMan
            Get
                If m_lm Is Nothing Then Return SharedLogBase.lm
                Return m_lm
            End Get
            Set(value As LogMan)
                m_lm = value
            End Set
        End Property

        Public Function Log(ByVal ex As Exception, Optional ByVal lmFilter As LogMan.LOG_MODE = LogMan.LOG_MODE.ALL) As MsgBoxResult
            Return SharedLogBase.LogTo(lm, ex, lmFilter)
        End Function

        Public Function Log(ByVal txt As String, Optional ByVal ls As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal lmFilter As LogMan.LOG_MODE = LogMan.LOG_MODE.ALL, Optional ByVal txtLong As String = Nothing) As MsgBoxResult
            Return SharedLogBase.LogTo(lm, txt, ls, lmFilter, txtLong)
        End Function
    End Class

    ''' <summary>
    ''' Passes the errors and warnings that the libraries trace (LangTrace) to a log manager,
    ''' while LoggingEnabled.
    ''' </summary>
    Public Class LogTrace
        Inherits TraceListener(Of LangTrace.TraceInfo)
        Private ReadOnly m_lm As LogMan
        Public LoggingEnabled As Boolean = True

        Public Sub New(ByVal lm As LogMan)
            m_lm = lm
            Singleton(Of LangTrace).Instance.RegisterListener(Me)
        End Sub

        Public Overrides Sub TraceInfo(eventCache As TraceEventCache, source As String, activityInfo As LangTrace.TraceInfo?, eventType As TraceEventType, infos As IEnumerable(Of LangTrace.TraceInfo))
            If Not LoggingEnabled OrElse eventType > TraceEventType.Warning Then Return
            For Each ti As LangTrace.TraceInfo In infos
                If ti.exception IsNot Nothing Then
                    m_lm.Log(ti.exception)
                Else
                    m_lm.Log(ti.text, If(eventType = TraceEventType.Warning, MsgBoxStyle.Exclamation, MsgBoxStyle.Critical))
                End If
            Next
        End Sub

        Protected Overrides Sub Dispose(disposing As Boolean)
            Singleton(Of LangTrace).Instance.UnregisterListener(Me)
            MyBase.Dispose(disposing)
        End Sub
    End Class

    ''' <summary>Appends to the error log file (&lt;temp&gt;\&lt;application&gt;_ErrorLog.txt).</summary>
    Public NotInheritable Class ErrorLog
        Public Enum LogType
            [Error] = 0
            Warning = 1
            Info = 2
            Debug = 3
        End Enum

        Private Shared ReadOnly locker As New Object

        Private Sub New()
        End Sub

        Public Shared ReadOnly Property LogFile As String
            Get
                Return FileServer.BuildPath(FileServer.GetTempDirectory, LogMan.strApp & "_ErrorLog.txt")
            End Get
        End Property

        Public Shared Sub DefaultLog(ByVal msg As String, Optional ByVal lt As LogType = LogType.Error)
            Try
                SyncLock locker
                    IO.File.AppendAllText(FileServer.GetLocalPath(LogFile), String.Format("{0:yyyy-MM-dd HH:mm:ss} [{1}] {2}{3}", Now, lt, msg, Environment.NewLine))
                End SyncLock
            Catch ex As Exception
                'a log that can't be written must not break its caller
            End Try
        End Sub
    End Class
End Namespace
