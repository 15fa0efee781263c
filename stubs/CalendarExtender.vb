' Stand-in for the AJAX Control Toolkit's CalendarExtender, which NuGet doesn't serve here: a
' server-side Calendar that a click on the popup button shows; the day picked goes into the target
' text box in Format and the calendar hides again.
Namespace AjaxControlToolkit
    Public Class CalendarExtender
        Inherits Calendar

        Public Property TargetControlID As String
        Public Property PopupButtonID As String
        Public Property Format As String

        Protected Overrides Sub OnLoad(ByVal e As EventArgs)
            MyBase.OnLoad(e)
            If Not Page.IsPostBack Then Visible = False
            AddHandler CType(NamingContainer.FindControl(PopupButtonID), ImageButton).Click, Sub() Visible = True
        End Sub

        Protected Overrides Sub OnSelectionChanged()
            CType(NamingContainer.FindControl(TargetControlID), TextBox).Text = SelectedDate.ToString(Format, Globalization.CultureInfo.InvariantCulture)
            Visible = False
            MyBase.OnSelectionChanged()
        End Sub
    End Class
End Namespace
