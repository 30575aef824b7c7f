' Connects the Save As PDF add-in to a host engine through IModuleAPI. Read-only properties report
' its key, registry section, display name, licensed user and assembly version. YSStartup loads the
' language strings, keeps the engine reference, records the add-in id in settings and then starts
' DoWordStartUp on a separate thread. YSShutdown cleans up the MAPI helper, logs the stop and
' releases the engine.
Imports System.Threading
Imports Redemption
Imports SaveAsPDF.SaveAsPDFShared
Imports ElnetoInterfaceEngine
Imports ElnetoShared

<System.Runtime.InteropServices.ProgId("CSaveAsPDF_NET.CSaveAsPDF")> Partial Public Class CSaveAsPDF
    Implements IModuleAPI

    ''' <summary>
    ''' Serves as the module key, returned as the string "47", and is also saved under the AddInId
    ''' setting at startup.
    ''' </summary>
    Private Const m_addInId As Integer = 47
    Private Const m_section As String = "SaveAsPDF"
    Private Const m_friendlyName As String = "Save As PDF"
    Private Const m_microsoftPDFDownloadURL As String = "http://www.microsoft.com/download/en/details.aspx?displaylang=en&id=9943"

    Private m_explorerButton As Integer = 1
    Private m_inspectorButton As Integer = 2
    Private m_frmProgress As frmProgress
    Private WithEvents m_saveManager As CSaveManager
    Private m_engine As IEngineAPI
    Private m_langStrings As Dictionary(Of String, String)

    Private Sub Class_Terminate_Renamed()
        m_engine = Nothing
    End Sub

    Private ReadOnly Property key() As String Implements IModuleAPI.Key
        Get
            key = CStr(m_addInId)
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
            User = YSUtil_GetUserNameFromVolumeLicenses()
        End Get
    End Property

    Private ReadOnly Property Version() As String Implements IModuleAPI.Version
        Get
            Version = My.Application.Info.Version.ToString()
        End Get
    End Property

    Private Function YSStartup(ByRef Engine As Object) As Integer Implements IModuleAPI.YSStartup
        'Engine is OUR oBJECT
        On Error GoTo errHandler

        YSUtil_LoadLanguageStrings(m_langStrings, m_section)

        ' Only the first engine passed in is kept, so a repeated startup does not replace it until
        ' shutdown sets it back to Nothing.
        If m_engine Is Nothing Then
            m_engine = Engine
        End If
        SaveSetting(YSUtil_GetAppTitle(), m_section, "AddInId", CStr(m_addInId))

        ' Startup returns as soon as the thread starts, so DoWordStartUp runs alongside the host.
        Dim t As New Thread(New ThreadStart(AddressOf DoWordStartUp))
        t.Start()

        Exit Function

' Any failure above is shown in a message box and then cleared, so the host sees the call return
' normally.
errHandler:
        YSUtil_MsgBox("Error occurred.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.Startup")
        Err.Clear()

    End Function

    Private Function YSShutdown() As Integer Implements IModuleAPI.YSShutdown
        On Error GoTo errHandler

        ' A failure here or in logging jumps straight to the handler, which skips releasing
        ' m_engine.
        Dim mapiUtil As MAPIUtils = CreateObject("SSOutlook.SSMAPIUtils")
        mapiUtil.Cleanup()
        mapiUtil = Nothing

        Dim log As New CLog
        log.SaveMessage(m_section, "Shutdown", "SaveAsPDF is stopping", False)
        log = Nothing

        m_engine = Nothing

        Exit Function

errHandler:
        YSUtil_MsgBox("Error ocurred during shutdown.  Reason: " & Err.Description, MsgBoxStyle.OkOnly, "SaveAsPDF.YSShutdown")

    End Function
End Class
