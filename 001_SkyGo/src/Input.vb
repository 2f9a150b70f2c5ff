Namespace Global.AlbeRo.Input

    Public Class Keyboard

        ' Raises KeyDown for each key pressed in the program's windows; a key marked Handled is swallowed.
        Public Class Hook
            Implements IMessageFilter

            Private Const WM_KEYDOWN As Integer = &H100
            Private Const WM_SYSKEYDOWN As Integer = &H104

            Public Event KeyDown(ByRef Key As KeyEventArgs, ByVal Modifiers As Integer, ByVal Flags As Integer)

            Sub New()
                Application.AddMessageFilter(Me)
            End Sub

            Public Function PreFilterMessage(ByRef m As Message) As Boolean Implements IMessageFilter.PreFilterMessage
                If (m.Msg <> WM_KEYDOWN And m.Msg <> WM_SYSKEYDOWN) Then Return False

                Dim key As New KeyEventArgs(CType(m.WParam.ToInt32(), Keys) Or Control.ModifierKeys)
                ' The flags byte of the key message: extended key, context, previous state, transition.
                RaiseEvent KeyDown(key, CInt(Control.ModifierKeys), CInt((m.LParam.ToInt64() >> 24) And &HFF))
                Return key.Handled
            End Function

        End Class

    End Class

    Public Class Mouse

        Private Const MOUSEEVENTF_LEFTDOWN As Integer = &H2
        Private Const MOUSEEVENTF_LEFTUP As Integer = &H4

        Private Declare Sub mouse_event Lib "user32.dll" (ByVal dwFlags As Integer, ByVal dx As Integer, ByVal dy As Integer, ByVal dwData As Integer, ByVal dwExtraInfo As IntPtr)

        Public Shared Property Position As Point
            Get
                Return Cursor.Position
            End Get
            Set(ByVal value As Point)
                Cursor.Position = value
            End Set
        End Property

        Public Shared Sub Hide()
            Cursor.Hide()
        End Sub

        Public Shared Sub Show()
            Cursor.Show()
        End Sub

        Public Shared Sub LeftClick()
            mouse_event(MOUSEEVENTF_LEFTDOWN, 0, 0, 0, IntPtr.Zero)
            mouse_event(MOUSEEVENTF_LEFTUP, 0, 0, 0, IntPtr.Zero)
        End Sub

    End Class

End Namespace
