''' <summary>
''' Drop-down that shows a content control just below another control. Raises DropDown when it
''' opens and DropDownClosed when it closes; it can be shown again after Close.
''' </summary>
Public Class Popup
    Inherits ToolStripDropDown

    Private ReadOnly _content As Control
    Private ReadOnly _anchor As Control

    Public Event DropDown(ByVal sender As Object, ByVal e As EventArgs)
    Public Event DropDownClosed(ByVal sender As Object, ByVal e As EventArgs)

    Public Sub New(ByVal content As Control, ByVal anchor As Control)
        _content = content
        _anchor = anchor
        Me.Padding = Padding.Empty
        Me.Items.Add(New ToolStripControlHost(content) With {.Margin = Padding.Empty, .Padding = Padding.Empty})
    End Sub

    Public Shadows Sub Show()
        MyBase.Show(_anchor, New Point(0, _anchor.Height))
    End Sub

    Protected Overrides Sub OnOpened(ByVal e As EventArgs)
        MyBase.OnOpened(e)
        _content.Size = _content.PreferredSize
        _content.Focus()
        RaiseEvent DropDown(Me, e)
    End Sub

    Protected Overrides Sub OnClosed(ByVal e As ToolStripDropDownClosedEventArgs)
        MyBase.OnClosed(e)
        RaiseEvent DropDownClosed(Me, e)
    End Sub
End Class
