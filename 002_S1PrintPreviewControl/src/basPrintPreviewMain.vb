' Shared helpers for the print preview program: a global trace object and graphics handle, Win32
' system-menu and shell imports, string reversal, and a reversible character-shift encoding.
' EnableExit gets a window's system menu and greys or re-enables its Close item. ShowError passes
' an exception to an error form. Encrypt and Decrypt mirror each other: every letter or digit that
' Encrypt shifts up into a higher code range, Decrypt shifts back down by the same amount, while
' other characters pass through unchanged.
Imports System.Runtime.InteropServices
Public Module basPrintPreviewMain
    ''' <summary>
    ''' SC_CLOSE is the Close command in a window's system menu; the MF_ flags are combined with Or
    ''' in EnableExit.
    ''' </summary>
    Private Const SC_CLOSE As Integer = &HF060
    Private Const MF_ENABLED As Integer = &H0
    Private Const MF_GRAYED As Integer = &H1
    Private Const MF_DISABLED As Integer = &H2
    Public g_Graphics As Graphics

    Public Enum LineConnectionType
        None = 1
        Open = 2
        Close = 3
        OpenClose = 4
        Continuous = 5
    End Enum

    Public Declare Function GetSystemMenu Lib "user32" (ByVal hWnd As IntPtr, ByVal revert As Boolean) As IntPtr
    Public Declare Function EnableMenuItem Lib "user32" (ByVal hMenu As IntPtr, ByVal item As Integer, ByVal enab As Integer) As Boolean

    ''' <summary>
    ''' Created when the module is first used; its constructor opens a log file at the root of drive
    ''' C named after the assembly.
    ''' </summary>
    Friend g_objTrace As New clsTrace

    Public Function Reverse(ByVal value As String) As String
        Dim i As Integer
        ' Strings of length 0 or 1 are their own reverse, so they are returned as they are.
        If value.Length <= 1 Then Return value
        Dim sb As New System.Text.StringBuilder
        For i = value.Length - 1 To 0 Step -1
            sb.Append(value.Chars(i))
        Next i
        Return sb.ToString
    End Function

    Public Sub EnableExit(ByVal hwnd As Long, ByVal ok As Boolean)

        Try
            Dim iState As Integer
            Dim lHwnd As IntPtr = GetSystemMenu(hwnd, False)
            iState = MF_ENABLED

            ' When ok is False, the Close item is disabled and greyed (2 Or 1 = 3); when True, 0
            ' re-enables it.
            If Not ok Then iState = MF_DISABLED Or MF_GRAYED

            EnableMenuItem(lHwnd, SC_CLOSE, iState)
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub
    Friend Sub ShowError(ByVal e As Exception, ByVal stage As String)
        Dim f As New frmError
        ' A Nothing stage becomes an empty string before it reaches the form.
        f.ShowError(e, If(stage Is Nothing, "", stage))
    End Sub


    Friend Declare Ansi Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" (ByVal hwnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, _
          ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) As Integer

    Friend Function Encrypt(ByVal icText As String) As String
        ' encrypts strings simply by shifting each character up by a certain value
        Dim pcText As String = ""
        Dim [cChar] As Char = vbNullChar
        Dim index As Integer
        Dim icLen As Integer = Len(icText)
        For index = 1 To icLen
            [cChar] = Mid$(icText, index, 1)
            Select Case Asc([cChar])
                ' A - Z
                Case 65 To 90
                    ' For example, 'A' (65) becomes 192 and 'Z' (90) becomes 217, which is exactly
                    ' the range Decrypt maps back.
                    [cChar] = Chr(Asc([cChar]) + 127)

                    ' a - z
                Case 97 To 122
                    ' 'a' (97) becomes 218 and 'z' (122) becomes 243, directly after the
                    ' upper-case range.
                    [cChar] = Chr(Asc([cChar]) + 121)

                    ' 0 - 9
                Case 48 To 57
                    ' '0' (48) becomes 244 and '9' (57) becomes 253, so the three shifted ranges
                    ' never overlap.
                    [cChar] = Chr(Asc([cChar]) + 196)

                    ' special handling
                Case 32
                    ' A space maps to itself; any other character falls through the Select
                    ' unchanged.
                    [cChar] = " "
            End Select
            pcText = pcText & [cChar]
        Next

        Encrypt = pcText
    End Function
    Friend Function Decrypt(ByVal icText As String) As String
        ' decrypts strings simply by shifting each character back down by a certain value
        Dim pcText As String = ""
        Dim [cChar] As Char = vbNullChar
        Dim index As Integer
        Dim icLen As Integer = Len(icText)
        For index = 1 To icLen
            [cChar] = Mid$(icText, index, 1)
            Select Case Asc([cChar])
                ' A - Z
                Case 192 To 217
                    ' This undoes Encrypt's upper-case shift, so 192 - 127 gives back 65 ('A').
                    [cChar] = Chr(Asc([cChar]) - 127)

                    ' a - z
                Case 218 To 243
                    [cChar] = Chr(Asc([cChar]) - 121)

                    ' 0 - 9
                Case 244 To 253
                    [cChar] = Chr(Asc([cChar]) - 196)

                    ' special handling for space char
                Case 32
                    [cChar] = " "
            End Select
            pcText = pcText & [cChar]
        Next
        Decrypt = pcText
    End Function

End Module
