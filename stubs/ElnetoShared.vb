' Stand-in for ElnetoShared, the maker's shared library of helpers that its add-in modules use, which
' cannot be had here: the helpers that this module calls, each doing its plain work, and CLog.
Imports System.Runtime.InteropServices
Imports System.Security.Cryptography
Imports System.Text

Namespace ElnetoShared

    Public Module CYSUtil

        ''' <summary>
        ''' This stub returns a fixed title, and the settings and the log folder are filed under it.
        ''' </summary>
        Public Function YSUtil_GetAppTitle() As String
            Return "ElnetoSoftware"
        End Function

        ' Reads "id=text" lines from Languages\<section>.txt beside the running program.
        Public Sub YSUtil_LoadLanguageStrings(ByRef langStrings As Dictionary(Of String, String), ByVal section As String)
            langStrings = New Dictionary(Of String, String)
            ' This stub has no fallback: a missing language file makes ReadAllLines throw. Lines
            ' with no "=" or an empty id are skipped, and a repeated id keeps its last text.
            For Each line In File.ReadAllLines(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages", section & ".txt"))
                Dim split As Integer = line.IndexOf("="c)
                If split > 0 Then langStrings(line.Substring(0, split)) = line.Substring(split + 1)
            Next
        End Sub

        Public Function YSUtil_GetHelpForControl(ByVal langStrings As Dictionary(Of String, String), ByVal id As Integer) As String
            Dim text As String = ""
            If langStrings IsNot Nothing Then langStrings.TryGetValue(CStr(id), text)
            Return text
        End Function

        Public Function YSUtil_MsgBox(ByVal prompt As String, ByVal buttons As MsgBoxStyle, ByVal title As String) As MsgBoxResult
            Return MsgBox(prompt, buttons, title)
        End Function

        ' A licence lookup: no volume licence is known here, so no user name is ever found.
        Public Function YSUtil_GetUserNameFromVolumeLicenses() As String
            Return ""
        End Function

        Public Function YSUtil_GetUserDefaultFolder(ByVal commonFolder As Boolean) As String
            Return YSUtil_FixPath(Environment.GetFolderPath(If(commonFolder, Environment.SpecialFolder.CommonDocuments, Environment.SpecialFolder.MyDocuments)))
        End Function

        Public Function YSUtil_FixPath(ByVal folder As String) As String
            If folder = "" OrElse folder.EndsWith("\") OrElse folder.EndsWith("/") Then Return folder
            Return folder & Path.DirectorySeparatorChar
        End Function

        Public Function YSUtil_ChooseFolder_Display(ByVal ownerHwnd As Integer, ByVal prompt As String, ByVal allowNewFolder As Boolean, ByVal startFolder As String) As String
            Using dialog As New FolderBrowserDialog
                dialog.Description = prompt
                dialog.ShowNewFolderButton = allowNewFolder
                dialog.SelectedPath = startFolder
                If dialog.ShowDialog() = DialogResult.OK Then Return dialog.SelectedPath
            End Using
            Return ""
        End Function

        Public Sub YSUtil_SetTheme(ByVal target As Control)
            target.BackColor = SystemColors.Control
            target.ForeColor = SystemColors.ControlText
            For Each child As Control In target.Controls
                YSUtil_SetTheme(child)
            Next
        End Sub

        Public Sub YSUtil_DestroyComObject(ByVal comObject As Object)
            If comObject IsNot Nothing AndAlso Marshal.IsComObject(comObject) Then Marshal.ReleaseComObject(comObject)
        End Sub

        Public Function YSUtil_GetMD5FromStringConvertToGUID(ByVal text As String) As Guid
            Using md5Hash As MD5 = MD5.Create()
                Return New Guid(md5Hash.ComputeHash(Encoding.UTF8.GetBytes(text)))
            End Using
        End Function

        ' The type name of an Outlook item: "MailItem", "MeetingItem", ...
        Public Function OutlookTypeName(ByVal item As Object) As String
            Return TypeName(item)
        End Function

    End Module

    ' Appends timestamped lines to <section>.log in the user's application-data folder.
    Public Class CLog
        Public Sub SaveMessage(ByVal section As String, ByVal functionName As String, ByVal message As String, ByVal isError As Boolean)
            Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), YSUtil_GetAppTitle())
            Directory.CreateDirectory(folder)
            File.AppendAllText(Path.Combine(folder, section & ".log"), String.Format("{0:yyyy-MM-dd HH:mm:ss} {1}{2}.{3}: {4}{5}", Now, If(isError, "ERROR ", ""), section, functionName, message, Environment.NewLine))
        End Sub
    End Class

End Namespace
