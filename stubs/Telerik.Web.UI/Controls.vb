' Stand-in for the commercial Telerik.Web.UI control suite: only the members that the add page
' uses. RadComboBox is a working drop-down built on ASP.NET's DropDownList; the other controls
' are plain containers.

Public Class RadScriptManager
    Inherits Panel
End Class

Public Class RadAjaxManager
    Inherits Panel
End Class

Public Class RadTabStrip
    Inherits Panel
End Class

Public Class RadMultiPage
    Inherits Panel
End Class

Public Class RadPageView
    Inherits Panel
End Class

Public Class RadAjaxPanel
    Inherits Panel
End Class

Public Enum RadComboBoxSort
    None
    Ascending
End Enum

Public Class RadComboBoxSelectedIndexChangedEventArgs
    Inherits EventArgs
End Class

Public Class RadComboBoxItem
    Public Property Text As String
    Public Property Value As String
    Public Property ToolTip As String
    Public Property Selected As Boolean

    ' Lets Items.Insert take a RadComboBoxItem: the combo keeps its items as ListItems, which
    ' the DropDownList saves in view state.
    Public Shared Widening Operator CType(item As RadComboBoxItem) As ListItem
        Dim li As New ListItem(item.Text, item.Value)
        li.Attributes("title") = item.ToolTip
        li.Selected = item.Selected
        Return li
    End Operator
End Class

Public Class RadComboBox
    Inherits DropDownList

    Public Shadows Event SelectedIndexChanged(sender As Object, e As RadComboBoxSelectedIndexChangedEventArgs)

    Public Property Sort As RadComboBoxSort

    Public Sub SortItems()
        If Sort = RadComboBoxSort.None Then Return
        Dim sorted = Items.Cast(Of ListItem)().OrderBy(Function(i) i.Text, StringComparer.Ordinal).ToArray()
        Items.Clear()
        Items.AddRange(sorted)
    End Sub

    Protected Overrides Sub OnSelectedIndexChanged(e As EventArgs)
        MyBase.OnSelectedIndexChanged(e)
        RaiseEvent SelectedIndexChanged(Me, New RadComboBoxSelectedIndexChangedEventArgs())
    End Sub

    ' Where several items are marked Selected, the first one in the final order is selected.
    Protected Overrides Sub OnPreRender(e As EventArgs)
        SelectedIndex = SelectedIndex
        MyBase.OnPreRender(e)
    End Sub
End Class
