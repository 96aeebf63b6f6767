' Stand-in for ElnetoShared, the maker's shared library: the app title, the log, and text insertion into a message.
Imports System.IO
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop.Outlook

Namespace ElnetoShared
    Public Class CYSUtil
        ' The title under which settings and the log are kept.
        Public Shared Function YSUtil_GetAppTitle() As String
            Return "Elneto"
        End Function

        ' Logs the prompt as an error; it opens no window.
        Public Shared Sub YSUtil_MsgBox(ByVal prompt As String, Optional ByVal buttons As MsgBoxStyle = MsgBoxStyle.OkOnly, Optional ByVal title As String = "")
            Call New CLog().SaveMessage(title, "YSUtil_MsgBox", prompt, True)
        End Sub
    End Class

    Public Class CLog
        Public Shared ReadOnly Property LogFile As String
            Get
                Return Path.Combine(Path.GetTempPath(), CYSUtil.YSUtil_GetAppTitle() & ".log")
            End Get
        End Property

        Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal message As String, ByVal isError As Boolean)
            File.AppendAllText(LogFile, String.Join(vbTab, Now.ToString("s"), If(isError, "ERROR", "INFO"), section, functionName, message) & Environment.NewLine)
        End Sub
    End Class

    Public Class CInspectorText
        ' Puts the text before the first quoted message's header, or at the end of the body where there is none.
        Public Function InsertTextBeforeNextEmailHeader(ByVal inspector As Inspector, ByVal text As String) As Boolean
            Dim item As MailItem = inspector.CurrentItem
            Dim header As Match = Regex.Match(item.Body, "^(-----Original Message-----|From:)", RegexOptions.Multiline)
            item.Body = item.Body.Insert(If(header.Success, header.Index, item.Body.Length), text)
            Return item.Body.Contains(text)
        End Function
    End Class
End Namespace
