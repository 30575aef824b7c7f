' Stand-in for ElnetoInterfaceEngine, the Outlook add-in engine that loads this module: a host program
' that cannot be had here. It holds the two interfaces the module and the engine talk through, and
' CEngine, a plain engine that creates a module by its ProgId, hands it the Outlook stand-in, adds its
' buttons, watches its folders for new mail, passes its messages on and writes its log.
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports HookLibrary

Namespace ElnetoInterfaceEngine

    Public Class EventSelectors
        Public Enum EventSelectorType
            ysESMultipleItemsInFolder
            evNewItemArrived
        End Enum
    End Class

    Public Interface IModuleAPI
        ReadOnly Property Key As String
        ReadOnly Property RegistryName As String
        ReadOnly Property FriendlyName As String
        ReadOnly Property User As String
        ReadOnly Property Version As String
        Function YSStartup(ByRef Engine As Object) As Integer
        Function YSShutdown() As Integer
        Function YSSendMessage(ByRef theMessage As String) As String
        Function YSExplorerOpen(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerActivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSExplorerDeactivate(ByVal explorer As Outlook.Explorer) As Integer
        Function YSInspectorOpen(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorActivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSInspectorDeactivate(ByVal inspector As Outlook.Inspector) As Integer
        Function YSButtonAction(ByRef buttonId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSMenuAction(ByRef menuId As Integer, ByRef CancelDefault As Boolean) As Integer
        Function YSHotkeyAction(ByRef theHotkey As KeyStroke) As Integer
        Function YSItemEvent(ByRef EventSelector As EventSelectors.EventSelectorType, ByRef item As Object, ByRef Cancel As Boolean, ByRef folderEntryId As String, ByRef folderStoreId As String) As Integer
    End Interface

    Public Interface IEngineAPI
        ReadOnly Property olApp As Outlook.Application
        Sub YSAddButtonExplorer(ByVal ysModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal beginGroup As Boolean, ByVal explorer As Outlook.Explorer, ByVal tag As String, ByVal registryName As String)
        Sub YSAddButtonInspector(ByVal ysModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal beginGroup As Boolean, ByVal inspector As Outlook.Inspector, ByVal tag As String, ByVal registryName As String)
        Sub YSSubscribeToMultipleItemEvents(ByVal ysModule As IModuleAPI, ByVal selector As EventSelectors.EventSelectorType, ByVal appTitle As String, ByVal section As String)
        Function YSSendMessageToModule(ByVal registryName As String, ByVal message As String) As String
        Function YSGetFolder(ByVal entryId As String, ByVal storeId As String) As Outlook.Folder
        Sub WriteToLog(ByVal ysModule As IModuleAPI, ByVal functionName As String, ByVal message As String)
    End Interface

    Public Class CEngine
        Implements IEngineAPI

        Private ReadOnly m_olApp As Outlook.Application
        Private ReadOnly m_modules As New List(Of IModuleAPI)
        Private m_explorerButton, m_inspectorButton As Integer
        Private m_explorerModule, m_inspectorModule As IModuleAPI
        ' The messages sent to modules that are not loaded: the "EngineQueue" status lines and the
        ' "AutoPrint" print requests.
        Public ReadOnly Messages As New List(Of String)

        Public Sub New(ByVal outlookApplication As Outlook.Application)
            m_olApp = outlookApplication
        End Sub

        Public ReadOnly Property olApp As Outlook.Application Implements IEngineAPI.olApp
            Get
                Return m_olApp
            End Get
        End Property

        Public Function LoadModule(ByVal progId As String) As IModuleAPI
            Dim ysModule As IModuleAPI = CreateObject(progId)
            m_modules.Add(ysModule)
            ysModule.YSStartup(Me)
            Return ysModule
        End Function

        Public Sub OpenExplorer(ByVal explorer As Outlook.Explorer)
            m_olApp.ActiveExplorer = explorer
            For Each ysModule In m_modules
                ysModule.YSExplorerOpen(explorer)
            Next
        End Sub

        Public Sub OpenInspector(ByVal inspector As Outlook.Inspector)
            m_olApp.ActiveInspector = inspector
            For Each ysModule In m_modules
                ysModule.YSInspectorOpen(inspector)
            Next
        End Sub

        ' A click on a button that was never added does nothing and answers -1.
        Public Function ClickExplorerButton() As Integer
            Return ClickButton(m_explorerModule, m_explorerButton)
        End Function

        Public Function ClickInspectorButton() As Integer
            Return ClickButton(m_inspectorModule, m_inspectorButton)
        End Function

        ''' <summary>
        ''' This stub clicks with cancelDefault set to False and drops whatever the module writes
        ''' back into it.
        ''' </summary>
        Private Function ClickButton(ByVal ysModule As IModuleAPI, ByVal buttonId As Integer) As Integer
            If ysModule Is Nothing Then Return -1
            Dim cancelDefault As Boolean = False
            Return ysModule.YSButtonAction(buttonId, cancelDefault)
        End Function

        ''' <summary>
        ''' This stub keeps only the module and the button id, one explorer button at a time, so a
        ''' later add replaces the earlier one; the caption, face, group, window, tag and registry
        ''' name are ignored.
        ''' </summary>
        Public Sub YSAddButtonExplorer(ByVal ysModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal beginGroup As Boolean, ByVal explorer As Outlook.Explorer, ByVal tag As String, ByVal registryName As String) Implements IEngineAPI.YSAddButtonExplorer
            m_explorerModule = ysModule
            m_explorerButton = buttonId
        End Sub

        Public Sub YSAddButtonInspector(ByVal ysModule As IModuleAPI, ByVal buttonId As Integer, ByVal faceId As Integer, ByVal caption As String, ByVal beginGroup As Boolean, ByVal inspector As Outlook.Inspector, ByVal tag As String, ByVal registryName As String) Implements IEngineAPI.YSAddButtonInspector
            m_inspectorModule = ysModule
            m_inspectorButton = buttonId
        End Sub

        ' Watches each folder that the module saved under its settings; mail added to one of them is
        ' handed to the module as a new item.
        Public Sub YSSubscribeToMultipleItemEvents(ByVal ysModule As IModuleAPI, ByVal selector As EventSelectors.EventSelectorType, ByVal appTitle As String, ByVal section As String) Implements IEngineAPI.YSSubscribeToMultipleItemEvents
            ' This stub ignores the selector: each saved folder is wired for new items only. A
            ' FolderCount that is not a number makes CInt throw, and ids that find no folder fail
            ' at YSGetFolder.
            For i = 0 To CInt(GetSetting(appTitle, section, "FolderCount", "0")) - 1
                Dim entryId As String = GetSetting(appTitle, section, "FolderEntryId" & i, "")
                Dim storeId As String = GetSetting(appTitle, section, "FolderStoreId" & i, "")
                AddHandler YSGetFolder(entryId, storeId).Items.ItemAdd,
                    Sub(item As Object)
                        Dim cancel As Boolean = False
                        ysModule.YSItemEvent(EventSelectors.EventSelectorType.evNewItemArrived, item, cancel, entryId, storeId)
                    End Sub
            Next
        End Sub

        Public Function YSSendMessageToModule(ByVal registryName As String, ByVal message As String) As String Implements IEngineAPI.YSSendMessageToModule
            For Each ysModule In m_modules
                If ysModule.RegistryName = registryName Then Return ysModule.YSSendMessage(message)
            Next
            Messages.Add(registryName & ": " & message)
            Console.WriteLine("[" & registryName & "] " & message)
            Return ""
        End Function

        Public Function YSGetFolder(ByVal entryId As String, ByVal storeId As String) As Outlook.Folder Implements IEngineAPI.YSGetFolder
            Return m_olApp.GetNamespace("MAPI").GetFolderFromID(entryId, storeId)
        End Function

        ''' <summary>
        ''' This stub always passes isError as False, so no line in the log carries the ERROR mark.
        ''' </summary>
        Public Sub WriteToLog(ByVal ysModule As IModuleAPI, ByVal functionName As String, ByVal message As String) Implements IEngineAPI.WriteToLog
            Dim log As New ElnetoShared.CLog
            log.SaveMessage(ysModule.RegistryName, functionName, message, False)
            Console.WriteLine("[log] " & functionName & ": " & message)
        End Sub

        Public Sub Shutdown()
            For Each ysModule In m_modules
                ysModule.YSShutdown()
            Next
            m_modules.Clear()
        End Sub
    End Class

End Namespace
