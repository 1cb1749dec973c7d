''' <summary>
''' A form that hosts one control of each kind, filled with a few fruits.
''' </summary>
Public Module Program

  Public Sub Main()
    Dim fruits As Object() = {"Apple", "Apricot", "Banana", "Cherry"}
    Dim combo1 As New CompletionCombo1()
    combo1.Items.AddRange(fruits)
    combo1.SetBounds(10, 10, 200, 24)
    Dim combo2 As New CompletionCombo2()
    combo2.Items.AddRange(fruits)
    combo2.SetBounds(10, 50, 200, 24)
    Dim form As New Form()
    form.Text = "CompletionCombo"
    form.Controls.AddRange(New Control() {combo1, combo2})
    Application.Run(form)
  End Sub

End Module
