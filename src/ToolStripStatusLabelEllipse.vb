''' <summary>
''' A status label that puts itself into the status strip, fills its width and shows a text too
''' long for it cut with an ellipsis. Text returns the whole text.
''' </summary>
Public Class ToolStripStatusLabelEllipse
  Inherits ToolStripStatusLabel

  Private mFullText As String = ""

  Public Sub New(ByVal oForm As Form, ByVal oStrip As StatusStrip, ByVal sName As String)
    Name = sName
    Spring = True
    TextAlign = ContentAlignment.MiddleLeft
    oStrip.Items.Add(Me)
  End Sub

  Public Overrides Property Text As String
    Get
      Return mFullText
    End Get
    Set(ByVal value As String)
      mFullText = If(value, "")
      ToolTipText = mFullText
      FitText()
    End Set
  End Property

  Protected Overrides Sub OnBoundsChanged()
    MyBase.OnBoundsChanged()
    FitText()
  End Sub

  Private Sub FitText()
    Dim sShow As String = mFullText
    Dim iWidth As Integer = Width - Padding.Horizontal - 6
    If iWidth > 0 AndAlso TextRenderer.MeasureText(sShow, Font).Width > iWidth Then
      Do While sShow.Length > 0 AndAlso TextRenderer.MeasureText(sShow & "...", Font).Width > iWidth
        sShow = sShow.Substring(0, sShow.Length - 1)
      Loop
      sShow &= "..."
    End If
    If MyBase.Text <> sShow Then MyBase.Text = sShow
  End Sub
End Class
