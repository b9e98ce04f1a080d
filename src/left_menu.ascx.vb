''' <summary>
''' Declares a user control class that adds no members to UserControl.
''' </summary>
Public Class left_menu
    Inherits System.Web.UI.UserControl
End Class
