' Stand-in for ElnetoInterfaceEngine, the engine that loads add-in modules into Outlook (the host).
' CInterfaceEngine keeps what modules ask of it; the host raises Outlook's events and clicks.
Imports System.Collections.Generic
Imports ElnetoShared
Imports ElnetoInterfaceEngine.EventSelectors
Imports HookLibrary
Imports Microsoft.Office.Interop.Outlook

Namespace ElnetoInterfaceEngine
    Namespace EventSelectors
        Public Enum EventSelectorType
            OutlookExplorerSelectionChange
        End Enum
    End Namespace

    Public Interface IModuleAPI
        ReadOnly Property Key As String
        ReadOnly Property RegistryName As String
        ReadOnly Property FriendlyName As String
        ReadOnly Property User As String
        ReadOnly Property Version As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer
    End Interface

    Public Interface IEngineAPI
        ReadOnly Property olApp As Application
        Sub YSSubscribeToItemEvent(ByVal addIn As IModuleAPI, ByVal selector As EventSelectorType, ByVal filter As String, ByVal tag As String)
        Sub YSAddButtonInspector(ByVal addIn As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal beginGroup As Boolean, ByVal inspector As Inspector, ByVal toolTip As String, ByVal tag As String)
        Sub YSAddMenuInspector(ByVal addIn As IModuleAPI, ByVal menuId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal menuCaption As String, ByVal inspector As Inspector, ByVal toolTip As String, ByVal tag As String, ByVal shortcut As String)
        Sub WriteToLog(ByVal addIn As IModuleAPI, ByVal functionName As String, ByVal message As String)
    End Interface

    ' A button (MenuCaption Nothing) or a menu item that a module added to an inspector.
    Public Class CInspectorControl
        Public AddIn As IModuleAPI, Id As Integer, Caption As String, MenuCaption As String, Inspector As Inspector

        Public Sub Click()
            If MenuCaption Is Nothing Then AddIn.YSButtonAction(Id, False) Else AddIn.YSMenuAction(Id, False)
        End Sub
    End Class

    Public Class CInterfaceEngine
        Implements IEngineAPI

        Public ReadOnly Subscriptions As New List(Of KeyValuePair(Of IModuleAPI, EventSelectorType))
        Public ReadOnly Controls As New List(Of CInspectorControl)
        ''' <summary>
        ''' This Application is a plain object whose ActiveInspector the host sets. In Outlook's
        ''' object model, ActiveInspector is a method that Outlook answers itself.
        ''' </summary>
        Private ReadOnly m_app As New Application

        Public ReadOnly Property olApp As Application Implements IEngineAPI.olApp
            Get
                Return m_app
            End Get
        End Property

        Public Sub YSSubscribeToItemEvent(ByVal addIn As IModuleAPI, ByVal selector As EventSelectorType, ByVal filter As String, ByVal tag As String) Implements IEngineAPI.YSSubscribeToItemEvent
            Subscriptions.Add(New KeyValuePair(Of IModuleAPI, EventSelectorType)(addIn, selector))
        End Sub

        Public Sub YSAddButtonInspector(ByVal addIn As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal beginGroup As Boolean, ByVal inspector As Inspector, ByVal toolTip As String, ByVal tag As String) Implements IEngineAPI.YSAddButtonInspector
            Controls.Add(New CInspectorControl With {.AddIn = addIn, .Id = buttonId, .Caption = caption, .Inspector = inspector})
        End Sub

        Public Sub YSAddMenuInspector(ByVal addIn As IModuleAPI, ByVal menuId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal menuCaption As String, ByVal inspector As Inspector, ByVal toolTip As String, ByVal tag As String, ByVal shortcut As String) Implements IEngineAPI.YSAddMenuInspector
            Controls.Add(New CInspectorControl With {.AddIn = addIn, .Id = menuId, .Caption = caption, .MenuCaption = menuCaption, .Inspector = inspector})
        End Sub

        Public Sub WriteToLog(ByVal addIn As IModuleAPI, ByVal functionName As String, ByVal message As String) Implements IEngineAPI.WriteToLog
            Call New CLog().SaveMessage(addIn.RegistryName, functionName, message, False)
        End Sub
    End Class
End Namespace
