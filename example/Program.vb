Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports Microsoft.Office.Interop.Outlook

' Does the engine's part: starts the module in the stand-in engine and clicks what it adds to a reply.
Module Program
    Sub Main()
        Dim engine As New CInterfaceEngine
        ' The reply text comes first and the quoted message follows its header line, so a quote
        ' inserted before that header lands between the two.
        Dim reply As New MailItem With {.Body = String.Join(vbCrLf, "See you on Friday.", "", "-----Original Message-----", "From: Ann Lee", "Subject: Lunch", "Shall we meet for lunch on Friday?")}
        engine.olApp.ActiveInspector = New Inspector With {.CurrentItem = reply}

        Dim addIn As IModuleAPI = CreateObject("CRandomQuotes_NET.CRandomQuotes")
        Console.WriteLine(addIn.FriendlyName & ", key " & addIn.Key & ", version " & addIn.Version)

        ' Startup comes first because the controls that the module adds later are registered with
        ' the engine it gets here.
        addIn.YSStartup(engine)
        addIn.YSExplorerOpen(New Explorer)
        addIn.YSInspectorOpen(engine.olApp.ActiveInspector)

        For Each control In engine.Controls
            control.Click()
            ' A button has no MenuCaption, so If gives "button" in its place.
            Console.WriteLine(vbCrLf & "Clicked " & control.Caption & " (" & If(control.MenuCaption, "button") & "):" & vbCrLf & reply.Body)
        Next

        Console.WriteLine(vbCrLf & "YSSendMessage: " & addIn.YSSendMessage(""))
        addIn.YSShutdown()
        Console.WriteLine("Log: " & CLog.LogFile)
    End Sub
End Module
