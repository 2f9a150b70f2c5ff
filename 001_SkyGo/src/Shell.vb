Namespace Global.AlbeRo.Shell

    Public Class Window

        Public Enum ShowWindowCommands
            Hide = 0
        End Enum

        Public Declare Function ShowWindow Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal nCmdShow As ShowWindowCommands) As Boolean
        Public Declare Function GetClassName Lib "user32.dll" Alias "GetClassNameA" (ByVal hWnd As IntPtr, ByVal lpClassName As System.Text.StringBuilder, ByVal nMaxCount As Integer) As Integer

        ' The handle of the program's active form, IntPtr.Zero when there is none.
        Public Shared Function GetActiveWindow() As IntPtr
            If (Form.ActiveForm Is Nothing) Then Return IntPtr.Zero
            Return Form.ActiveForm.Handle
        End Function

    End Class

End Namespace
