''' <summary>
''' Handles typing in OnKeyPress itself, building the text from the caret position and marking most
''' keys handled so the base control does not insert them a second time.
''' </summary>
Public Class CompletionCombo2 : Inherits System.Windows.Forms.ComboBox
  ''' <summary>
  ''' Nothing in this class changes this flag, so the list always opens on typing, Back, "." and
  ''' Up/Down.
  ''' </summary>
  Private bAutoDropDown As Boolean = True
  Protected Overrides Sub OnKeyPress(ByVal e As System.Windows.Forms.KeyPressEventArgs)
    Dim curPos As Int32 = Me.SelectionStart

    Dim itm As Int32
    Dim s As String
    Select Case e.KeyChar
      Case Chr(Keys.Enter), Chr(Keys.Escape)
        e.Handled = False
        Dim backupString As String = ""
        If Me.SelectedIndex < 0 Then
          backupString = Me.Text
        Else
          ' See below comment.
          Me.Text = Me.Items(Me.SelectedIndex).ToString
        End If
        Me.DroppedDown = False

        ' Adding this code because in WinXP, forcing the dropdown closed 
        ' wipes the text.
        If backupString <> "" Then
          Me.Text = backupString
        End If
        e.Handled = True
      Case Chr(Keys.Back), "."
        If bAutoDropDown Then
          If Me.DroppedDown = False Then
            Me.DroppedDown = True
          End If
        End If
        If curPos > 1 Then ' Need the length >= 1
          ' Turn off the selection so that the temp string isn't preempted.
          Me.SelectionStart = curPos

          curPos -= 1

          s = Me.Text.Substring(0, curPos)
          Me.SelectionLength = 0
        Else
          s = ""
          itm = -1     ' Reset the item index.
          curPos = 0
        End If
        e.Handled = False

        ' Back and "." reach the base control with Handled False, so it deletes or inserts the
        ' character itself.
        MyBase.OnKeyPress(e)

      Case Chr(0) To Chr(31), Chr(127)
        ' Other control characters, such as Ctrl+V or Ctrl+A, go on unhandled to the base control.
        MyBase.OnKeyPress(e)

      Case Else
        If bAutoDropDown Then
          If Me.DroppedDown = False Then
            Me.DroppedDown = True
          End If
        End If
        ' Any text after the caret is dropped. For example, "Ap" with the caret at 2 and key "p"
        ' gives s = "App" and curPos 3.
        s = Me.Text.Substring(0, curPos) & e.KeyChar.ToString
        curPos += 1
        ' Tries an exact item match first, then the first item starting with s.
        itm = Me.FindStringExact(s)
        If itm = -1 Then
          itm = Me.FindString(s)
        End If
        If itm > -1 Then
          If Me.GetItemText(Me.Items(itm)).ToLower.StartsWith(s.ToLower) Then
            Me.SelectedIndex = itm
            ' Selects the completed remainder so the next key replaces it. For example, typing
            ' "App" with "Apple" in the list selects "le".
            Me.SelectionStart = s.Length
            Me.SelectionLength = Me.Text.Length - Me.SelectionStart
            e.Handled = True
            MyBase.OnKeyPress(e)
          Else
            ' When no item matches, the text is rewritten here and marked handled so the base
            ' control does not add the key again.
            Me.SelectedIndex = -1
            Me.Text = s
            Me.SelectionStart = s.Length
            e.Handled = True
          End If
        Else
          ' Override the default beep sound that intercepts
          ' the keystroke when the text is not present in 
          ' items.
          Me.SelectedIndex = -1
          Me.Text = s
          Me.SelectionStart = s.Length
          e.Handled = True

        End If
    End Select
  End Sub

  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' This makes sure the dropdown opens when arrowing through the combo.
    If (e.KeyCode = Keys.Up) Or (e.KeyCode = Keys.Down) Then
      If bAutoDropDown Then
        If Me.DroppedDown = False Then
          Me.DroppedDown = True
          ' Only the press that opens the list is marked handled. Later Up/Down presses are left
          ' unhandled.
          e.Handled = True
        End If
      End If
    End If
    MyBase.OnKeyDown(e)
  End Sub

End Class
