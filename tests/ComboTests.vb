''' <summary>
''' Tests of the two controls: each is hosted on a shown Form, and keys reach it as the keyboard
''' sends them: KeyDown, then KeyPress, then the TextChanged of the edit.
''' </summary>
Public Class ComboTests

  ''' <summary>
  ''' Opens the protected key handlers of CompletionCombo1 to the tests.
  ''' </summary>
  Private Class Combo1 : Inherits CompletionCombo1
    ''' <summary>
    ''' Sends the KeyDown of a key, then types text at the caret as the edit box does.
    ''' </summary>
    Public Sub Type(ByVal key As Keys, ByVal text As String)
      Me.OnKeyDown(New KeyEventArgs(key))
      Me.SelectedText = text
    End Sub
  End Class

  ''' <summary>
  ''' Opens the protected key handlers of CompletionCombo2 to the tests.
  ''' </summary>
  Private Class Combo2 : Inherits CompletionCombo2
    ''' <summary>
    ''' Sends one KeyPress and tells whether it was marked handled.
    ''' </summary>
    Public Function Press(ByVal c As Char) As Boolean
      Dim e As New KeyPressEventArgs(c)
      Me.OnKeyPress(e)
      Return e.Handled
    End Function

    ''' <summary>
    ''' Sends one KeyDown and tells whether it was marked handled.
    ''' </summary>
    Public Function Down(ByVal key As Keys) As Boolean
      Dim e As New KeyEventArgs(key)
      Me.OnKeyDown(e)
      Return e.Handled
    End Function
  End Class

  ''' <summary>
  ''' Hosts the control on a shown Form that has it focused. The item "A" is an exact match that
  ''' comes after "Apple", which starts with it.
  ''' </summary>
  Private Shared Function Host(Of T As {ComboBox, New})() As T
    Dim combo As New T()
    combo.Items.AddRange(New Object() {"Apple", "Apricot", "Banana", "A"})
    Dim form As New Form()
    form.Controls.Add(combo)
    form.Show()
    combo.Focus()
    Return combo
  End Function

  <Fact>
  Public Sub ExactMatchSelectsItemInItsCase()
    Dim combo As Combo1 = Host(Of Combo1)()
    Dim changes As Integer = 0
    AddHandler combo.TextChanged, Sub() changes += 1
    combo.Type(Keys.A, "ap")
    Assert.Equal("ap", combo.Text)
    Assert.Equal(-1, combo.SelectedIndex)
    Assert.Equal(1, changes)
    combo.Type(Keys.P, "ple")
    Assert.Equal(0, combo.SelectedIndex)
    Assert.Equal("Apple", combo.Text)
    Assert.Equal(5, combo.SelectionStart)
    Assert.True(combo.DroppedDown)
    Assert.True(changes >= 2)
  End Sub

  <Fact>
  Public Sub NoCompletionAfterBackOrDelete()
    Dim combo As Combo1 = Host(Of Combo1)()
    combo.Type(Keys.Back, "apple")
    Assert.Equal(-1, combo.SelectedIndex)
    combo.SelectAll()
    combo.Type(Keys.Delete, "apricot")
    Assert.Equal(-1, combo.SelectedIndex)
    Assert.Equal("apricot", combo.Text)
    combo.SelectAll()
    combo.Type(Keys.B, "banana")
    Assert.Equal(2, combo.SelectedIndex)
    Assert.Equal("Banana", combo.Text)
  End Sub

  <Fact>
  Public Sub PrefixCompletionWhileTyping()
    Dim combo As Combo2 = Host(Of Combo2)()
    Assert.True(combo.Press("a"c))
    Assert.Equal(3, combo.SelectedIndex)
    Assert.True(combo.Press("p"c))
    Assert.True(combo.Press("r"c))
    Assert.Equal(1, combo.SelectedIndex)
    Assert.Equal("Apricot", combo.Text)
    Assert.Equal(3, combo.SelectionStart)
    Assert.Equal(4, combo.SelectionLength)
    Assert.True(combo.DroppedDown)
    Assert.True(combo.Press("x"c))
    Assert.Equal(-1, combo.SelectedIndex)
    Assert.Equal("Aprx", combo.Text)
    Assert.Equal(4, combo.SelectionStart)
    ' "!" shares its code with Keys.PageUp, and Ctrl+V sends a control character.
    Assert.True(combo.Press("!"c))
    Assert.Equal("Aprx!", combo.Text)
    Assert.False(combo.Press(Chr(22)))
    Assert.Equal("Aprx!", combo.Text)
  End Sub

  <Fact>
  Public Sub CommitKeysCloseTheList()
    Dim combo As Combo2 = Host(Of Combo2)()
    combo.Press("x"c)
    Assert.True(combo.Press(Chr(Keys.Escape)))
    Assert.False(combo.DroppedDown)
    Assert.Equal(-1, combo.SelectedIndex)
    Assert.Equal("x", combo.Text)
    ' With "Banana" selected and its remainder deleted, Enter restores the item's text.
    combo.SelectionStart = 0
    combo.Press("b"c)
    combo.SelectedText = ""
    Assert.True(combo.Press(Chr(Keys.Enter)))
    Assert.False(combo.DroppedDown)
    Assert.Equal("Banana", combo.Text)
  End Sub

  <Fact>
  Public Sub BackAndDotOpenTheListUnhandled()
    Dim combo As Combo2 = Host(Of Combo2)()
    Assert.False(combo.Press(Chr(Keys.Back)))
    Assert.True(combo.DroppedDown)
    combo.DroppedDown = False
    Assert.False(combo.Press("."c))
    Assert.True(combo.DroppedDown)
  End Sub

  <Fact>
  Public Sub UpDownHandledOnlyWhenOpeningTheList()
    Dim combo As Combo2 = Host(Of Combo2)()
    Dim downs As Integer = 0
    AddHandler combo.KeyDown, Sub() downs += 1
    Assert.True(combo.Down(Keys.Down))
    Assert.True(combo.DroppedDown)
    Assert.False(combo.Down(Keys.Up))
    Assert.Equal(2, downs)
  End Sub

End Class
