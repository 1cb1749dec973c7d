''' <summary>
''' Completes the entry only when the typed text exactly matches a list item, and opens the list
''' while focused.
''' </summary>
Public Class CompletionCombo1 : Inherits System.Windows.Forms.ComboBox

  Private _AutoComplete As Boolean = True

  ''' <summary>
  ''' KeyDown comes before the TextChanged caused by the same key, so the flag set here decides
  ''' whether that edit is completed.
  ''' </summary>
  Protected Overrides Sub OnKeyDown(ByVal e As System.Windows.Forms.KeyEventArgs)
    ' No autocompletion after delete or backspace
    _AutoComplete = (e.KeyCode <> Keys.Delete) And (e.KeyCode <> Keys.Back)
    MyBase.OnKeyDown(e)
  End Sub

  Protected Overrides Sub OnTextChanged(ByVal e As System.EventArgs)

    If (_AutoComplete) Then ' We dont want to run this code when user presses backspace  
      ' A temporary variable to hold our string
      Dim ComboString As String = Me.Text
      ' The actual variable that will contain the index to the search
      Dim ItemIndex As Integer = Me.FindStringExact(ComboString)
      ' If our string is found then make the found data visible in the combobox 
      If (ItemIndex >= 0) Then
        ' Lock events so we don't get infinate loops. I.E. A text change triggers 
        '  a selection changed, which selects a name and changes the text, which
        '   then changes the selection, which ....... ON and On       
        _AutoComplete = False
        ' Select our item and ensure user can see it
        Me.SelectedIndex = ItemIndex
        ' Unlock our events.
        _AutoComplete = True
        ' Select the leter after out item so we can continue to type. If we didn't do 
        ' do this we would keep adding letters on to the end of the word in the correct
        ' case.
        Me.Select(ComboString.Length + 1, Me.Text.Length)
        ' if our combobox is in focus make the dropdown browsable
        If (Me.Focused) Then
          Me.DroppedDown = True
        End If
      End If
    End If
    ' Runs whether or not a match was found, so TextChanged handlers see every edit.
    MyBase.OnTextChanged(e)
  End Sub

End Class
