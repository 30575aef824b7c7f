' Progress window that applies the shared theme and loads the "SaveAsPDF" language strings when it
' opens, and closes when Done is called.
Imports ElnetoShared

Friend Class frmProgress
    Inherits System.Windows.Forms.Form

    Private m_langStrings As Dictionary(Of String, String)

    Public Sub Done()
        Me.Close()
    End Sub

    Private Sub frmProgress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        On Error GoTo errorHandler

        CYSUtil.YSUtil_SetTheme(Me)

        ' The strings must be loaded before SetControlsWithLocalStrings runs, because it reads the
        ' title and label text from this dictionary by the numeric keys 230 and 231.
        CYSUtil.YSUtil_LoadLanguageStrings(m_langStrings, "SaveAsPDF")
        SetControlsWithLocalStrings()

        Exit Sub

errorHandler:
        Dim errorMessage As String
        errorMessage = "Error occurred loading form.  Reason: " + Err.Description
        CYSUtil.YSUtil_MsgBox(errorMessage, MsgBoxStyle.OkOnly, "SaveAsPDF.frmProgress.Load")

    End Sub

    Private Sub SetControlsWithLocalStrings()
        Me.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 230)
        Me.lblProcessing.Text = CYSUtil.YSUtil_GetHelpForControl(m_langStrings, 231)
    End Sub

End Class
