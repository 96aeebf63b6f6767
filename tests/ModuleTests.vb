Imports System.IO
Imports ElnetoInterfaceEngine
Imports ElnetoInterfaceEngine.EventSelectors
Imports ElnetoShared
Imports Microsoft.Office.Interop.Outlook
Imports Xunit

' The module keeps its state in program settings, so these tests run one after another (one class).
Public Class ModuleTests
    Implements IDisposable
    ''' <summary>
    ''' Settings are kept under the app title in the module's "RandomQuotes" section, which the
    ''' module also reads, as the UserName and QuotesIndex tests show.
    ''' </summary>
    Private ReadOnly m_app As String = CYSUtil.YSUtil_GetAppTitle()
    ''' <summary>
    ''' GetTempFileName creates an empty file. xUnit builds a new instance for each test, so each
    ''' test writes its own file and Dispose removes it.
    ''' </summary>
    Private ReadOnly m_quotes As String = Path.GetTempFileName()

    ' Creates the module as the engine does and starts it; QuotesFile names a file of the given text.
    Private Function StartModule(ByVal engine As CInterfaceEngine, ByVal quotes As String) As IModuleAPI
        File.WriteAllText(m_quotes, quotes)
        SaveSetting(m_app, "RandomQuotes", "QuotesFile", m_quotes)
        ' Each start begins at the first quote, whatever an earlier test left in QuotesIndex.
        SaveSetting(m_app, "RandomQuotes", "QuotesIndex", "1")
        ' CreateObject makes the module from its COM ProgID, as the engine would, so the module
        ' must be registered.
        Dim addIn As IModuleAPI = CreateObject("CRandomQuotes_NET.CRandomQuotes")
        addIn.YSStartup(engine)
        Return addIn
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        DeleteSetting(m_app, "RandomQuotes", "QuotesFile")
        File.Delete(m_quotes)
    End Sub

    <Fact>
    Public Sub IdentityNamesTheModuleAndItsUser()
        SaveSetting(m_app, "RandomQuotes", "UserName", "Ann")
        Dim addIn As IModuleAPI = StartModule(New CInterfaceEngine, "")
        Assert.Equal({"24", "RandomQuotes", "Random Quotes", "Ann"}, {addIn.Key, addIn.RegistryName, addIn.FriendlyName, addIn.User})
        Assert.Matches("^\d+(\.\d+){3}$", addIn.Version)
        DeleteSetting(m_app, "RandomQuotes", "UserName")
    End Sub

    <Fact>
    Public Sub StartupRecordsAddInIdAndKeepsTheFirstEngine()
        SaveSetting(m_app, "RandomQuotes", "AddInId", "0")
        Dim first As New CInterfaceEngine, second As New CInterfaceEngine
        Dim addIn As IModuleAPI = StartModule(first, "")
        ' A second start must not replace the engine: the two inspector controls still go to the
        ' first one.
        addIn.YSStartup(second)
        addIn.YSInspectorOpen(New Inspector)
        ' AddInId was set to "0" beforehand, so "24" shows that startup wrote the module's key
        ' there.
        Assert.Equal("24", GetSetting(m_app, "RandomQuotes", "AddInId"))
        Assert.Equal(2, first.Controls.Count)
        Assert.Empty(second.Controls)
    End Sub

    <Fact>
    Public Sub ExplorerOpenSubscribesAndInspectorOpenAddsButtonAndMenuItem()
        Dim engine As New CInterfaceEngine, inspector As New Inspector
        Dim addIn As IModuleAPI = StartModule(engine, "")
        addIn.YSExplorerOpen(New Explorer)
        addIn.YSInspectorOpen(inspector)
        ' Single throws unless exactly one subscription was made, so opening an explorer
        ' subscribes once.
        Assert.Same(addIn, engine.Subscriptions.Single().Key)
        Assert.Equal(EventSelectorType.OutlookExplorerSelectionChange, engine.Subscriptions.Single().Value)
        ' Both controls have Id 1. The button's MenuCaption is Nothing, so its string ends in a
        ' space.
        Assert.Equal({"1 Insert Random Quote ", "1 Insert Random Quote &Actions"},
                     engine.Controls.Select(Function(c) c.Id & " " & c.Caption & " " & c.MenuCaption))
        Assert.All(engine.Controls, Sub(c) Assert.Same(inspector, c.Inspector))
    End Sub

    <Fact>
    Public Sub ButtonAndMenuItemInsertTheNextQuotesBeforeTheQuotedHeader()
        Dim engine As New CInterfaceEngine
        Dim reply As New MailItem With {.Body = "Thanks." & vbCrLf & vbCrLf & "-----Original Message-----" & vbCrLf & "From: Ann"}
        engine.olApp.ActiveInspector = New Inspector With {.CurrentItem = reply}
        Dim addIn As IModuleAPI = StartModule(engine, "First" & vbLf & vbLf & "Second" & vbLf & vbLf & "Third")
        addIn.YSInspectorOpen(engine.olApp.ActiveInspector)
        ' The button is clicked first, then the menu item. The header starts at index 11, so
        ' "First" & vbCrLf goes in there. "Second" & vbCrLf then goes in before the header again,
        ' which puts it after "First". The file's LF line ends come out as CRLF.
        engine.Controls.ForEach(Sub(c) c.Click())
        Assert.Equal("Thanks." & vbCrLf & vbCrLf & "First" & vbCrLf & "Second" & vbCrLf & "-----Original Message-----" & vbCrLf & "From: Ann", reply.Body)
    End Sub

    ' Calls FetchQuote count times on a file of the given text, from the given QuotesIndex.
    Private Function FetchQuotes(ByVal quotes As String, ByVal index As String, ByVal count As Integer) As String()
        ' The cast reaches FetchQuote, which is not part of IModuleAPI.
        Dim addIn As CRandomQuotes = StartModule(New CInterfaceEngine, quotes)
        ' The index is written after startup, so FetchQuote must read QuotesIndex each time it is
        ' called.
        SaveSetting(m_app, "RandomQuotes", "QuotesIndex", index)
        ' ToArray runs the calls in turn, and each call moves on one quote.
        Return Enumerable.Range(1, count).Select(Function(i) addIn.FetchQuote(m_quotes)).ToArray()
    End Function

    <Fact>
    Public Sub FetchQuoteGivesTheQuotesInTurnThenStartsOver()
        ' Quotes are separated by a blank line. A two-line quote comes back with both lines, each
        ' ending in CRLF, and the fourth call wraps to the first quote.
        Assert.Equal({"One" & vbCrLf, "Two" & vbCrLf, "Three a" & vbCrLf & "Three b" & vbCrLf, "One" & vbCrLf},
                     FetchQuotes("One" & vbLf & vbLf & "Two" & vbLf & vbLf & "Three a" & vbLf & "Three b" & vbLf, "1", 4))
    End Sub

    <Fact>
    Public Sub FetchQuoteGivesALastOneLineQuote()
        Assert.Equal({"A" & vbCrLf, "B" & vbCrLf, "A" & vbCrLf, "B" & vbCrLf}, FetchQuotes("A" & vbLf & vbLf & "B" & vbLf, "1", 4))
    End Sub

    <Fact>
    Public Sub FetchQuoteReadsFromTheStartWhenTheFileIsShorterThanTheIndex()
        ' The file has three lines, so index 9 is past its end and reading starts again from the
        ' first quote.
        Assert.Equal({"A" & vbCrLf, "B" & vbCrLf, "A" & vbCrLf}, FetchQuotes("A" & vbLf & vbLf & "B" & vbLf, "9", 3))
    End Sub

    <Fact>
    Public Sub FetchQuoteAnswersNotFoundForAMissingFileOrAnUnreadableIndex()
        Dim addIn As CRandomQuotes = StartModule(New CInterfaceEngine, "One" & vbLf)
        Assert.Equal("Not Found", addIn.FetchQuote(m_quotes & ".missing"))
        ' An index that is not a number gives the same answer as a missing file.
        SaveSetting(m_app, "RandomQuotes", "QuotesIndex", "x")
        Assert.Equal("Not Found", addIn.FetchQuote(m_quotes))
    End Sub

    <Fact>
    Public Sub SendMessageAnswersNoError()
        Assert.Equal("noerror", StartModule(New CInterfaceEngine, "").YSSendMessage("hello"))
    End Sub

    <Fact>
    Public Sub ShutdownCleansUpMapiThenLogsTheStop()
        Dim addIn As IModuleAPI = StartModule(New CInterfaceEngine, "")
        ' The log is deleted so that its first line is the first thing shutdown writes. Each log
        ' line ends with its message field, which EndsWith checks.
        File.Delete(CLog.LogFile)
        addIn.YSShutdown()
        Dim lines = File.ReadAllLines(CLog.LogFile)
        Assert.EndsWith("MAPI session cleaned up", lines(0))
        Assert.EndsWith("RandomQuotes is stopping", lines(1))
    End Sub
End Class
