' Adds an "Insert Random Quote" button and Actions menu entry to Outlook inspectors as they open,
' and inserts the next quote from a text file when either is used. The host engine is handed over
' in YSStartup, which must run first because later callbacks, logging and insertion all reach the
' host through m_engine. A button or menu action runs InsertRandomQuote, which resolves the quotes
' file path from settings, gets text from FetchQuote and passes it to CInspectorText for insertion
' into the active inspector. Quotes are blocks of non-blank lines separated by blank lines, and
' FetchQuote returns them in file order, keeping its place in the QuotesIndex setting between
' calls.
Imports System.Runtime.InteropServices
Imports System.IO
Imports System.Windows.Forms

Imports ElnetoShared
Imports ElnetoInterfaceEngine
Imports ElnetoInterfaceEngine.EventSelectors

Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.FileIO

Imports Microsoft.Office.Interop.Outlook
Imports Microsoft.Win32

Imports HookLibrary

<ProgId("CRandomQuotes_NET.CRandomQuotes")> Public Class CRandomQuotes
    Implements IModuleAPI

    Private Const m_addInId As Integer = 24
    Private Const m_section As String = "RandomQuotes"
    Private Const m_friendlyName As String = "Random Quotes"

    ''' <summary>
    ''' Host engine reference, set by YSStartup and cleared by YSShutdown; the methods that call
    ''' through it cannot work before startup or after shutdown.
    ''' </summary>
    Public m_engine As IEngineAPI


    Private Sub Class_Terminate_Renamed()
        m_engine = Nothing
    End Sub

    Private ReadOnly Property Key() As String Implements IModuleAPI.Key
        Get
            ' The add-in id as text, "24".
            Key = CStr(m_addInId)
        End Get
    End Property

    Private ReadOnly Property RegistryName() As String Implements IModuleAPI.RegistryName
        Get
            RegistryName = m_section
        End Get
    End Property
    Private ReadOnly Property FriendlyName() As String Implements IModuleAPI.FriendlyName
        Get
            FriendlyName = m_friendlyName
        End Get
    End Property
    Private ReadOnly Property User() As String Implements IModuleAPI.User
        Get
            ' Read from saved settings on each access; empty when no UserName has been stored.
            User = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "UserName", "")
        End Get
    End Property
    Private ReadOnly Property Version() As String Implements IModuleAPI.Version
        Get
            Version = My.Application.Info.Version.ToString
        End Get
    End Property


    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup

        On Error GoTo ErrHandler


        ' A later call keeps the first engine rather than replacing it.
        If m_engine Is Nothing Then
            m_engine = Engine
        End If


        ' Both this success path and the error path return 0, since the handler leaves the
        ' function at its default value.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "AddInId", CStr(m_addInId))

        YSStartup = 0
        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, , "RandomQuotes.Startup")
        Err.Clear()
    End Function
    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown

        Dim oLog As CLog
        Dim oMAPIUtils As Redemption.MAPIUtils


        On Error GoTo ErrHandler



        ' Created late-bound by ProgID, used only to call Cleanup, and released right away.
        oMAPIUtils = CreateObject("SSOutlook.SSMAPIUtils")
        oMAPIUtils.Cleanup()
        oMAPIUtils = Nothing

        oLog = New CLog
        With oLog
            .SaveMessage(m_section, "Shutdown", "RandomQuotes is stopping", False)
        End With
        oLog = Nothing


        m_engine = Nothing


        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err.Description, MsgBoxResult.Ok, "RandomQuotes.YSShutdown")

    End Function
    Private Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage

        On Error GoTo ErrHandler

        ' Returns "noerror" whatever message is passed; the message is not examined.
        YSSendMessage = "noerror"

        Exit Function
ErrHandler:
        CYSUtil.YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxResult.Ok, "RandomQuotes.SendMessage")
    End Function

    Private Function YSExplorerOpen(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerOpen

        ' Asks the engine to report explorer selection changes to this module; the other explorer
        ' callbacks do nothing.
        m_engine.YSSubscribeToItemEvent(Me, EventSelectorType.OutlookExplorerSelectionChange, "", "")

    End Function
    Private Function YSExplorerClose(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerClose

    End Function
    Private Function YSExplorerActivate(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerActivate

    End Function
    Private Function YSExplorerDeactivate(ByVal explorer As Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate

    End Function


    Private Function YSInspectorOpen(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorOpen

        ' The button and the menu item share the same numeric arguments and caption, and both are
        ' added each time an inspector opens.
        m_engine.YSAddButtonInspector(Me, 1, 2056, "Insert Random Quote", False, inspector, "", "")

        m_engine.YSAddMenuInspector(Me, 1, 2056, "Insert Random Quote", "&Actions", inspector, "", "", "")

    End Function
    Private Function YSInspectorClose(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorClose

    End Function
    Private Function YSInspectorActivate(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorActivate

    End Function
    Private Function YSInspectorDeactivate(ByVal inspector As Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate

    End Function


    ''' <summary>
    ''' The button id is ignored, so any button routed here inserts a quote.
    ''' </summary>
    Private Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSButtonAction

        InsertRandomQuote()
    End Function

    Private Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer Implements IModuleAPI.YSMenuAction

        InsertRandomQuote()
    End Function
    Private Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer Implements IModuleAPI.YSHotkeyAction

    End Function


    Private Sub WriteToLog(ByRef functionName As String, ByRef msg As String)
        m_engine.WriteToLog(Me, functionName, msg)
    End Sub


    ''' <summary>
    ''' Returns the quote starting at the saved 1-based line index, each line followed by CrLf, and
    ''' saves the index of the line after it; returns "Not Found" when no text is read. Example:
    ''' lines A, B, blank, C with index 1 return A and B and save 4; the next call skips three
    ''' lines, returns C, reaches the end and saves 1.
    ''' </summary>
    Function FetchQuote(ByRef quotesFile As String) As String
        Dim i As Integer
        Dim reading As Boolean
        Dim quote As String
        FetchQuote = "Not Found"

        Dim line As String
        Dim lastLine As Integer
        Dim reader As StreamReader
        Dim currentStep As Integer

        On Error GoTo ErrHandler

        currentStep = 2

        ' The setting is text converted to Integer; the default "1" starts at the first line.
        lastLine = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesIndex", "1")

        currentStep = 4

        reader = New StreamReader(quotesFile)

        currentStep = 6

        ' Skips the lines of quotes already used. If the file is shorter than the saved index, the
        ' index restarts at 1 and the file is read again from its first line.
        If lastLine > 1 Then
            For i = 1 To lastLine - 1
                reader.ReadLine()
                ' The check follows each read, so an index one past the last line also restarts:
                ' with 5 lines and index 6, the fifth skipped read reaches the end.
                If reader.EndOfStream Then
                    lastLine = 1
                    reader.Close()
                    reader = New StreamReader(quotesFile)
                    Exit For
                End If
            Next i
        End If

        currentStep = 8

        reading = True

        quote = ""

        ' Reads non-blank lines until a blank line or the end of the file ends the quote.
        While reading
            currentStep = 10
            line = reader.ReadLine()

            currentStep = 12

            ' If the first line read is blank, quote stays empty. This call then returns
            ' "Not Found" and only moves the index past the blank lines.
            If Trim(line) = "" Then
                While Trim(line) = ""
                    lastLine = lastLine + 1
                    line = reader.ReadLine()
                    ' Reaching the end of the file while the lines read are still blank restarts
                    ' the index at 1.
                    If reader.EndOfStream And Trim(line) = "" Then
                        currentStep = 14
                        reading = False
                        lastLine = 1
                        Exit While
                    End If
                End While
                reading = False
            Else
                quote = quote & line & vbCrLf
                lastLine = lastLine + 1
                currentStep = 16
                ' A quote ending on the last line wraps the index back to 1.
                If reader.EndOfStream Then
                    currentStep = 18
                    reading = False
                    lastLine = 1
                End If
            End If
        End While

        ' Whitespace-only text still returns "Not Found".
        If Trim(quote) <> "" Then FetchQuote = quote

        currentStep = 18
        ' If an error occurs before this point, the handler runs and the index keeps its old
        ' value.
        SaveSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesIndex", CStr(lastLine))

        currentStep = 20

        reader.Close()

        Exit Function
ErrHandler:
        ' currentStep holds the last step marker reached, which the message reports as a line.
        CYSUtil.YSUtil_MsgBox("Error occurred at line " & CStr(currentStep) & "; Reason: " & Err.Description, , "RandomQuotes.FetchQuote")

        Err.Clear()
    End Function
    ''' <summary>
    ''' Shows the wait cursor, inserts the next quote ahead of the next e-mail header in the active
    ''' inspector, logs the result, and restores the cursor on both the normal and error exits.
    ''' </summary>
    Private Sub InsertRandomQuote()
        'Begin program code
        Dim quote As String
        Dim quotesFile As String
        Dim success As Boolean

        Dim iText As CInspectorText
        Dim currentStep As Integer
        On Error GoTo ErrHandler

        currentStep = 2
        WriteToLog("InsertRandomQuote", "Entering InsertRandomQuote")

        Cursor.Current = Cursors.WaitCursor

        currentStep = 6

        quotesFile = GetSetting(CYSUtil.YSUtil_GetAppTitle, m_section, "QuotesFile", "Not Found")
        ' Without a QuotesFile setting the path falls back to quotes.txt in the application
        ' folder.
        If quotesFile = "Not Found" Then quotesFile = My.Application.Info.DirectoryPath & "\quotes.txt"

        If quotesFile <> "Not Found" Then

            currentStep = 8
            quote = FetchQuote(quotesFile)

            currentStep = 9

            If quote <> "Not Found" Then
                currentStep = 50
                WriteToLog("InsertRandomQuote", "Inserting text: " & quote)
                iText = New CInspectorText
                success = iText.InsertTextBeforeNextEmailHeader(m_engine.olApp.ActiveInspector, quote)
                iText = Nothing
                WriteToLog("InsertRandomQuote", "Inserted text: " & success.ToString)
            Else
                ' Messages appear only when the file is missing; an existing file with no text at
                ' the saved index gives no message, though FetchQuote has still moved the index.
                If Not My.Computer.FileSystem.FileExists(quotesFile) Then
                    MsgBox("Error: Unable to obtain quote.  Reason: The quotes file (at " & quotesFile & ") cannot be found.", , m_friendlyName)
                    ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred: Unable to obtain quote.  Reason: The quotes file (at " & quotesFile & ") cannot be found.", , "RandomQuotes.InsertRandomQuote")
                End If
            End If


        Else
            MsgBox("Error: Unable to find quote file.  Reason: The quotes file (at " & quotesFile & ") cannot be found.", , m_friendlyName)
            ElnetoShared.CYSUtil.YSUtil_MsgBox("Error occurred: Unable to find quote file.  Reason: The quotes file (at " & quotesFile & ") cannot be found.", , "RandomQuotes.InsertRandomQuote")

        End If

        Cursor.Current = Cursors.Default
        WriteToLog("InsertRandomQuote", "Leaving InsertRandomQuote")
        Exit Sub
ErrHandler:
        Dim ErrReason As String
        ' The quote is empty here if the error came before FetchQuote returned.
        ErrReason = "Error occurred on line: " & CStr(currentStep) & "; Reason: " & Err.Description & vbCrLf & "Quote: " & quote
        ElnetoShared.CYSUtil.YSUtil_MsgBox(ErrReason, , "RandomQuotes.InsertRandomQuote")
        ' Restores the cursor here because the error jump skips the reset on the normal path.
        Cursor.Current = Cursors.Default
        Err.Clear()
    End Sub


End Class
