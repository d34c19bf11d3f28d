' Builds log lines and sends each one to the .NET Trace listeners and, when a response object is
' set, also to that response at the matching level. StartMethod pushes and EndMethod pops
' MethodEntry records on a stack, so every line can carry the innermost method name and the
' nesting depth, after an optional prefix. Calls to StartMethod and EndMethod must come in matched
' pairs on the same instance. WriteEvent skips both the prefixes and the trace.
Imports System.Text
Imports System.Diagnostics
Imports Pellelix.QuickIntegrationKit


Public Class IPLogging
#Region " Private classes "

    ''' <summary>
    ''' Timing record for one entered method; StartMethod creates one per call.
    ''' </summary>
    Private Class MethodEntry
        Private _name As String
        Property Name() As String
            Get
                Return _name
            End Get
            Set(ByVal Value As String)
                _name = Value
            End Set
        End Property

        Private _startTime As Date
        Property StartTime() As Date
            Get
                Return _startTime
            End Get
            Set(ByVal Value As Date)
                _startTime = Value
            End Set
        End Property

        Private _endTime As Date
        Property EndTime() As Date
            Get
                Return _endTime
            End Get
            Set(ByVal Value As Date)
                _endTime = Value
            End Set
        End Property

        ''' <summary>
        ''' CType rounds TotalMilliseconds to the nearest integer. For example, a start of
        ''' 12:00:00.000 and an end of 12:00:01.2504 give 1250.
        ''' </summary>
        Function Duration() As Integer
            Return CType(_endTime.Subtract(_startTime).TotalMilliseconds, Integer)
        End Function
    End Class

#End Region


#Region " Private variables "

    Private _response As IPellelixResponse
    Private _logPrefix As String = String.Empty
    Private _className As String = String.Empty
    ''' <summary>
    ''' Stack of MethodEntry objects whose last item is the innermost method; its Count is the level
    ''' shown in each line.
    ''' </summary>
    Private _methods As New ArrayList

#End Region


#Region " Private methods "

    ''' <summary>
    ''' Pieces are joined as prefix, method details, then message. For example, prefix
    ''' "IP_SharePoint", class "Loader", stack [Init, Load] and message "Entering" give
    ''' "(IP_SharePoint) (level: 2) Loader::Load - Entering".
    ''' </summary>
    Private Function AddMessagePrefixes(ByVal message As String) As String
        Dim _stringBuilder As New StringBuilder

        _stringBuilder.Append(GetLogPrefix)
        _stringBuilder.Append(GetMethodDetails)
        _stringBuilder.Append(message)

        Return _stringBuilder.ToString()
    End Function

    Private Function GetMethodDetails() As String
        GetMethodDetails = String.Empty
        ' Method details appear only when a class name came from a constructor and at least one
        ' method is on the stack; otherwise the empty string stays as the result.
        If _className <> String.Empty Then
            If _methods.Count <> 0 Then
                Dim _methodDetails As MethodEntry

                _methodDetails = DirectCast(_methods.Item(_methods.Count - 1), MethodEntry)
                GetMethodDetails = "(level: " & _methods.Count & ") " & _className & "::" & _methodDetails.Name & " - "
            End If
        End If
    End Function

    Private Function GetLogPrefix() As String
        If _logPrefix <> String.Empty Then
            Return "(" & _logPrefix & ") "
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Must follow a matching StartMethod, because with an empty stack Item(Count - 1) throws. The
    ''' exit line is written before the entry is removed, so it still shows this method's name and
    ''' level.
    ''' </summary>
    Public Sub EndMethod()
        Dim _methodDetails As MethodEntry
        _methodDetails = DirectCast(_methods.Item(_methods.Count - 1), MethodEntry)
        _methodDetails.EndTime = Now
        Dim _message As String
        _message = "Exiting (" & _methodDetails.Duration.ToString & "ms)"
        WriteLog(_message)
        _methods.RemoveAt(_methods.Count - 1)
    End Sub

#End Region


#Region " Public methods "

    Property LogPrefix() As String
        Get

            Return _logPrefix
        End Get
        Set(ByVal Value As String)
            _logPrefix = Value
        End Set
    End Property

#End Region


#Region " Constructors "

    Public Sub New()
    End Sub

    Public Sub New(ByVal className As String, ByVal logPrefix As String)
        _className = className
        _logPrefix = logPrefix
    End Sub

    Public Sub New(ByVal className As String, ByVal logPrefix As String, ByVal response As IPellelixResponse)
        _className = className
        _logPrefix = logPrefix
        _response = response
    End Sub

    Public Sub New(ByRef response As IPellelixResponse)
        _response = response
    End Sub

    Public Sub New(ByVal logPrefix As String)
        _logPrefix = logPrefix
    End Sub

    Public Sub New(ByRef response As IPellelixResponse, ByVal logPrefix As String)
        _response = response
        _logPrefix = logPrefix
    End Sub

#End Region


#Region " Public properties "

    Public Property QIKResponse() As IPellelixResponse
        Get
            Return _response
        End Get
        Set(ByVal Value As IPellelixResponse)
            _response = Value
        End Set
    End Property

    ''' <summary>
    ''' The entry is pushed before logging so the "Entering" line already carries the new method and
    ''' its level.
    ''' </summary>
    Public Sub StartMethod(ByVal methodName As String)
        Dim _methodDetails As New MethodEntry
        _methodDetails.Name = methodName
        _methodDetails.StartTime = Now
        _methods.Add(_methodDetails)

        WriteLog("Entering")
    End Sub

    Public Enum LogLevelEnum
        Information
        Warning
        [Error]
        NoLogging
    End Enum

#End Region

#Region " Write event "

    ''' <summary>
    ''' Events go only to the response, with no prefixes and no trace. NoLogging matches no case and
    ''' writes nothing, as does a missing response.
    ''' </summary>
    Public Sub WriteEvent(ByVal summary As String, ByVal details As String, ByVal loglevel As LogLevelEnum)
        If WriteToQIKResponse() Then
            Select Case loglevel
                Case LogLevelEnum.Error
                    _response.ReportErrorEvent(summary, details)
                Case LogLevelEnum.Warning
                    _response.ReportWarningEvent(summary, details)
                Case LogLevelEnum.Information
                    _response.ReportInfoEvent(summary, details)
            End Select
        End If
    End Sub

#End Region

#Region " Write log "

    Public Sub WriteLog(ByVal message As String)
        WriteLog(message, LogLevelEnum.Information)
    End Sub

    ''' <summary>
    ''' The trace line is written for every level, including NoLogging; the level only decides which
    ''' response method, if any, receives the message.
    ''' </summary>
    Public Sub WriteLog(ByVal message As String, ByVal loglevel As LogLevelEnum)
        WriteTrace(message)
        WriteQIKResponse(message, loglevel)
    End Sub

#End Region


#Region " Private methods "

    Private Sub WriteQIKResponse(ByVal message As String, ByVal logLevel As LogLevelEnum)
        message = AddMessagePrefixes(message)
        If WriteToQIKResponse() Then
            Select Case logLevel
                Case LogLevelEnum.Error
                    _response.LogErrorMessage(message)
                Case LogLevelEnum.Warning
                    _response.LogWarningMessage(message)
                Case LogLevelEnum.Information
                    _response.LogInfoMessage(message)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The response is optional; when it is Nothing, logging falls back to the trace alone.
    ''' </summary>
    Private Function WriteToQIKResponse() As Boolean
        Return Not IsNothing(_response)
    End Function

    Private Sub WriteTrace(ByVal message As String)
        message = AddMessagePrefixes(message)
        Trace.WriteLine(message)
    End Sub

#End Region

End Class

''' <summary>
''' The log prefix of the SharePoint activities, as Common.IPLOGGING_APP_NAME.
''' </summary>
Public Module IPLoggingApp
    Public Const IPLOGGING_APP_NAME As String = "IP_SharePoint"
End Module
