' Stand-in for Microsoft.Office.Interop.Outlook, Outlook's object model: Outlook can't run here.
' Only the members that the module and the other stand-ins call.
Namespace Microsoft.Office.Interop.Outlook
    Public Class Application
        ' Set by the host: the window in which a message is being composed.
        Public Property ActiveInspector As Inspector
    End Class

    Public Class Explorer
    End Class

    Public Class Inspector
        Public Property CurrentItem As Object
    End Class

    Public Class MailItem
        Public Property Body As String = ""
    End Class
End Namespace
