''' <summary>
''' Helpers shared by the back office pages.
''' </summary>
Public Class ClsFunction

    ''' <summary>
    ''' The kind of list being filled.
    ''' </summary>
    Public Enum _TypeList
        Normal = 0
    End Enum

    ''' <summary>
    ''' Fills Cbo with one item a row of Dt. The items of Cbo stay when AppendItems is True, and
    ''' SelectedValue is selected when Cbo holds it.
    ''' </summary>
    Public Sub AddDataTableIntoCbo(ByVal Dt As DataTable, ByVal Cbo As ListControl, ByVal TextField As String, ByVal ValueField As String, ByVal SelectedValue As String, ByVal AppendItems As Boolean, ByVal TypeList As _TypeList)
        If Not AppendItems Then Cbo.Items.Clear()
        For Each Dr As DataRow In Dt.Rows
            Cbo.Items.Add(New ListItem(Dr(TextField).ToString(), Dr(ValueField).ToString()))
        Next
        If Cbo.Items.FindByValue(SelectedValue) IsNot Nothing Then Cbo.SelectedValue = SelectedValue
    End Sub
End Class
