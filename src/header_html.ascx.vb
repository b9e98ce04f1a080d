''' <summary>
''' Declares a user control class that adds no members to UserControl.
''' </summary>
Public Class header_html
    Inherits System.Web.UI.UserControl
End Class
