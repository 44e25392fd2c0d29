'-----------------------------------------------------------------------------
Friend Class clsTrace
    ''' <summary>
    ''' These fields are Shared, so all instances share one switch and one context. Only the
    ''' listener belongs to each instance.
    ''' </summary>
    Private Shared m_Trace As System.Diagnostics.BooleanSwitch
    Private Shared m_TraceLevel As System.Diagnostics.TraceSwitch
    Private Shared m_ComponentName As String
    Private Shared m_MemberName As String
    Private Shared m_Context As String
    Private m_TraceListener As System.Diagnostics.TextWriterTraceListener

    Friend Sub New()
        ' The log file sits at the root of drive C and is named after the assembly.
        Dim logfile As String = "c:\" & My.Application.Info.AssemblyName & ".log"
        m_TraceListener = New System.Diagnostics.TextWriterTraceListener(logfile)
        System.Diagnostics.Trace.AutoFlush = True

        ' The "Trace" and "TraceLevel" switch names are looked up in the application's
        ' configuration. The shared switches are made once, so a later instance keeps a run-time
        ' SetTrace.
        If m_Trace Is Nothing Then
            m_Trace = New System.Diagnostics.BooleanSwitch("Trace", _
             "Used for tracing procedure calls and exits")

            m_TraceLevel = New System.Diagnostics.TraceSwitch("TraceLevel", _
             "Used for detailed tracing")
        End If

    End Sub
    Friend Sub SetContext(ByVal Component As String, ByVal Member As String, Optional ByVal Context As String = "")
        ' We use these to compose the logging information at the beginning of 
        ' every entry
        m_ComponentName = Component
        m_MemberName = Member
        m_Context = Context
        ' A line is logged on every call while tracing is enabled, even when Context is empty.
        LogTrace(Context)
    End Sub
    Friend Sub LogTrace(ByVal msg As String)
        ' Write tracing information

        m_Context = msg
        ' If trace is lit up then write to the log
        ' We use methods of the TextWriterTraceListener class because
        ' we declared a new instance of it
        If m_Trace.Enabled Then
            ' The line is the current time, then component, two tabs, member, ": " and the
            ' message.
            m_TraceListener.WriteLine(Now & " " & m_ComponentName & vbTab & vbTab & m_MemberName & ": " & msg)
            ' Trace.AutoFlush reaches only the listeners in Trace.Listeners, so this one flushes itself.
            m_TraceListener.Flush()
        End If

    End Sub

    Public WriteOnly Property SetTrace() As Boolean
        Set(ByVal Value As Boolean)
            ' This overrides the configured "Trace" switch at run time.
            m_Trace.Enabled = Value
        End Set
    End Property

    Public Property Context() As String
        Get
            Context = m_Context
        End Get
        Set(ByVal Value As String)
            m_Context = Value
            ' Setting the context also logs it.
            LogTrace(Context)
        End Set
    End Property
End Class
'-----------------------------------------------------------------------------
