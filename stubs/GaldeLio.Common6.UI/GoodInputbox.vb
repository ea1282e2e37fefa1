' Stand-in for GaldeLio.Common6.UI's GoodInputbox: asks for one line of text.
Imports System.Windows.Controls

Partial Public Class GoodInputbox
  ''' <summary>True with the text in result when OK was pressed; the box starts with defaultText.</summary>
  Public Shared Function Show(owner As Object, prompt As String, ByRef result As String, defaultText As String, title As String, validator As Object) As Boolean
    Dim box As New TextBox With {.Text = If(defaultText, "")}
    If Not DialogBuilder.ShowInputDialog(TryCast(owner, Window), title, prompt, box) Then Return False
    result = box.Text
    Return True
  End Function
End Class
