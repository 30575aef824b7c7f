' Handles the host engine's module callbacks for Outlook explorer and inspector windows. On
' explorer open it prepares default settings, revalidates the saved folder entries against their
' stored full paths, adds the explorer button, and subscribes to multi-item folder events when the
' AutomaticMode setting is nonzero. On inspector open it adds a button only for sent mail or
' meeting items. The close, activate and deactivate callbacks have empty bodies and return the
' default zero. All settings are read and written under the app title and m_section.
Imports ElnetoInterfaceEngine
Imports ElnetoShared
Imports System.IO
Imports Outlook = Microsoft.Office.Interop.Outlook
Imports System.Windows.Forms
Imports HookLibrary
Imports SaveAsPDF.SaveAsPDFShared
Imports InfoBox

Partial Public Class CSaveAsPDF
    Implements IModuleAPI


    ''' <summary>
    ''' Does nothing with the message and returns "noerror".
    ''' </summary>
    Function YSSendMessage(ByRef theMessage As String) As String Implements IModuleAPI.YSSendMessage
        On Error GoTo PROC_ERR
        Return ("noerror")
PROC_EXIT:
        Exit Function
PROC_ERR:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.SendMessage")
    End Function

    Function YSExplorerOpen(ByVal explorer As Microsoft.Office.Interop.Outlook.Explorer) As Int32 Implements IModuleAPI.YSExplorerOpen
        ' Runs before the settings reads below and before the folder check.
        EnsureDefaultSettings()
        CheckFolders()
        Call m_engine.YSAddButtonExplorer(Me, m_explorerButton, 0, m_friendlyName, False, explorer, m_section, m_section)
        'are we automatic?
        Dim autoMode As Integer = GetSetting(YSUtil_GetAppTitle(), m_section, "AutomaticMode", "0")
        ' The stored string is converted to Integer and any nonzero value counts as True: "1"
        ' gives 1 and subscribes, while the default "0" does not.
        If autoMode Then
            'ok set up automatic operations
            Call m_engine.YSSubscribeToMultipleItemEvents(Me, EventSelectors.EventSelectorType.ysESMultipleItemsInFolder, YSUtil_GetAppTitle, m_section)
        End If
    End Function

    ''' <summary>
    ''' Walks the indexed folder settings from 0 to FolderCount minus one. For example, FolderCount
    ''' "3" checks indexes 0, 1 and 2. Entries missing a name or entry id are skipped.
    ''' </summary>
    Private Sub CheckFolders()
        On Error GoTo PROC_ERR

        Dim i As Integer
        Dim maxFolders As Integer = GetSetting(YSUtil_GetAppTitle(), m_section, "FolderCount", "0")

        For i = 0 To maxFolders - 1
            'save info
            Dim folderName As String = GetSetting(YSUtil_GetAppTitle(), m_section, "FolderName" & i, "Not Found")
            If folderName = "Not Found" Then Continue For
            Dim folderEntryId As String = GetSetting(YSUtil_GetAppTitle(), m_section, "FolderEntryId" & i, "Not Found")
            Dim folderStoreId As String = GetSetting(YSUtil_GetAppTitle(), m_section, "FolderStoreId" & i, "Not Found")
            Dim folderFullPath As String = GetSetting(YSUtil_GetAppTitle(), m_section, "FolderFullPath" & i, "Not Found")
            If folderEntryId = "Not Found" Then Continue For
            Dim folder As New CFolder
            folder.Name = folderName
            folder.EntryId = folderEntryId
            folder.StoreId = folderStoreId
            ' Without a saved full path the entry is left unchecked.
            If folderFullPath <> "Not Found" Then
                'we saved the full path string during last close of this extension
                Dim changed As Boolean = False
                Dim mgr As New CSaveManager
                mgr.CheckAndFixFolder(folder, changed, folderFullPath, Me.m_engine.olApp)
                If changed Then
                    'write the new settings
                    SaveSetting(YSUtil_GetAppTitle(), m_section, "FolderEntryId" & i, folder.EntryId)
                    SaveSetting(YSUtil_GetAppTitle(), m_section, "FolderStoreId" & i, folder.StoreId)
                End If
            End If
            folder = Nothing
        Next

PROC_EXIT:
        Exit Sub
' An error stops the loop, so any later folders stay unchecked.
PROC_ERR:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.CheckFolders")
    End Sub

    Function YSExplorerClose(ByVal explorer As Outlook.Explorer) As Int32 Implements IModuleAPI.YSExplorerClose

    End Function

    Function YSExplorerActivate(explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerActivate

    End Function

    Function YSExplorerDeactivate(explorer As Outlook.Explorer) As Integer Implements IModuleAPI.YSExplorerDeactivate

    End Function

    Private Function YSInspectorDeactivate(inspector As Outlook.Inspector) As Integer

    End Function

    Function YSInspectorOpen(inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorOpen
        On Error GoTo PROC_ERR
        Dim itm As Object
        ' Records the last step reached, so the error message names it. A failure while reading
        ' CurrentItem reports 2, and one while adding the button reports 6.
        Dim lineNumber As Integer = 2

        itm = inspector.CurrentItem
        lineNumber = 4
        ' Items of other types, and mail or meeting items not yet sent, get no button.
        If OutlookTypeName(itm) = "MailItem" Or OutlookTypeName(itm) = "MeetingItem" Then
            'don't want to do unsent items
            If itm.Sent = True Then
                lineNumber = 6
                Call m_engine.YSAddButtonInspector(Me, m_inspectorButton, 0, m_friendlyName, False, inspector, m_section, m_section)
            End If
        End If
        lineNumber = 8
        ' Releases the COM item whatever its type.
        Call YSUtil_DestroyComObject(itm)
        lineNumber = 10
        itm = Nothing
PROC_EXIT:
        Exit Function

PROC_ERR:
        YSUtil_MsgBox("Error occurred at line " & lineNumber & ".  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.YSInspectorOpen")
    End Function

    Function YSInspectorClose(ByVal inspector As Outlook.Inspector) As Int32 Implements IModuleAPI.YSInspectorClose

    End Function

    Function YSInspectorActivate(inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorActivate

    End Function

    ''' <summary>
    ''' This method is the one bound to the interface's deactivate callback; the private
    ''' YSInspectorDeactivate above is not.
    ''' </summary>
    Function IModuleAPI_YSInspectorDeactivate(inspector As Outlook.Inspector) As Integer Implements IModuleAPI.YSInspectorDeactivate

    End Function

End Class
