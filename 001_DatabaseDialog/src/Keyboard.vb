''' <summary>
''' Reads the state of Shift, Ctrl, Alt, Insert and Caps Lock through the Win32 GetKeyState call,
''' which reflects the calling thread's input state. Each shared function queries one virtual-key
''' code and keeps nothing between calls.
''' </summary>
Friend Class Keyboard
   Private Declare Function GetKeyState Lib "User32" (ByVal nVirtKey As Integer) As Short

   Private Shared VK_SHIFT As Integer = &H10
   Private Shared VK_CONTROL As Integer = &H11
   Private Shared VK_MENU As Integer = &H12
   Private Shared VK_INSERT As Integer = &H2D
   Private Shared VK_CAPSLOCK As Integer = &H14


   Public Shared Function CtrlKeyPressed() As Boolean
      Dim lngKeyState As Short

      lngKeyState = GetKeyState(VK_CONTROL)

      ' GetKeyState sets the high-order bit of its Short result while the key is down, so any
      ' negative value means held.
      If lngKeyState < 0 Then
         CtrlKeyPressed = True
      Else
         CtrlKeyPressed = False
      End If
   End Function

   Public Shared Function ShiftKeyPressed() As Boolean
      Dim lngKeyState As Short

      lngKeyState = GetKeyState(VK_SHIFT)

      If lngKeyState < 0 Then
         ShiftKeyPressed = True
      Else
         ShiftKeyPressed = False
      End If
   End Function

   Public Shared Function AltKeyPressed() As Boolean
      Dim lngKeyState As Short

      lngKeyState = GetKeyState(VK_MENU)

      If lngKeyState < 0 Then
         AltKeyPressed = True
      Else
         AltKeyPressed = False
      End If
   End Function

   Public Shared Function InsertKeyPressed() As Boolean

      ' A result above zero means the low-order toggle bit is set while the high-order bit is
      ' clear.
      Return (GetKeyState(VK_INSERT) > 0)
   End Function

   Public Shared Function CapsLockKeyPressed() As Boolean

      Return (GetKeyState(VK_CAPSLOCK) > 0)
   End Function
End Class
