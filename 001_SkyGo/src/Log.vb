Namespace Global.AlbeRo.Reporting

    ' Writes each entry as one line on standard output, with its level and type.
    Public Class Log

        Public Enum Level
            Info = 1
        End Enum

        Public Enum Type
            Debug
            Notice
            Warning
            Critical
        End Enum

        Private m_debug As Boolean

        ' Debug entries are written when debug is True, or when their writer forces them.
        Sub New(ByVal debug As Boolean)
            m_debug = debug
        End Sub

        Public Sub Write(ByVal message As String, Optional ByVal level As Integer = Level.Info, Optional ByVal type As Type = Type.Notice, Optional ByVal force As Boolean = False)
            If (type <> Log.Type.Debug Or m_debug Or force) Then
                Console.WriteLine("[{0}] [{1}] {2}", level, type, message)
            End If
        End Sub

    End Class

End Namespace
