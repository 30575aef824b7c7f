' The start: a short host that does Outlook's and the engine's part. It files the .eml mails of a
' folder in the Inbox of one mailbox, lets the engine stand-in load the module by its ProgId, and
' clicks its explorer or inspector button, or delivers the mails as newly arrived.
Imports ElnetoInterfaceEngine
Imports Outlook = Microsoft.Office.Interop.Outlook

Module Program
    Function Main(ByVal args As String()) As Integer
        If args.Length < 2 OrElse Not {"explorer", "inspector", "arrive"}.Contains(args(1)) Then
            Console.WriteLine("Usage: SaveAsPDFHost.exe <folder of .eml files> <explorer|inspector|arrive> [Name=Value ...]")
            Return 2
        End If
        ' The product's settings page is not part of this code: the pairs are saved as its settings.
        For Each pair In args.Skip(2)
            Dim split As Integer = pair.IndexOf("="c)
            SaveSetting(ElnetoShared.CYSUtil.YSUtil_GetAppTitle(), "SaveAsPDF", pair.Substring(0, split), pair.Substring(split + 1))
        Next

        Dim olApp As New Outlook.Application
        Dim session As Outlook.NameSpace = olApp.GetNamespace("MAPI")
        Dim mailbox As Outlook.Folder = session.Folders.Add("Mailbox - " & Environment.UserName)
        Dim inbox As Outlook.Folder = mailbox.Folders.Add("Inbox")
        For Each folder As Outlook.Folder In {inbox, mailbox.Folders.Add("Exceptions")}
            Console.WriteLine("Folder " & folder.FolderPath & ": EntryId " & folder.EntryID & ", StoreId " & folder.StoreID)
        Next
        Dim mails As List(Of Object) = Directory.GetFiles(args(0), "*.eml").OrderBy(Function(f) f).Select(Function(f) session.OpenSharedItem(f)).ToList()

        Dim engine As New CEngine(olApp)
        engine.LoadModule("CSaveAsPDF_NET.CSaveAsPDF")
        If args(1) <> "arrive" Then mails.ForEach(Sub(mail) mail.Move(inbox))
        engine.OpenExplorer(New Outlook.Explorer With {.Selection = New Outlook.Selection(inbox.Items)})
        Select Case args(1)
            Case "explorer"
                engine.ClickExplorerButton()
            Case "inspector"
                engine.OpenInspector(New Outlook.Inspector With {.CurrentItem = mails(0)})
                engine.ClickInspectorButton()
            Case "arrive"
                mails.ForEach(Sub(mail) mail.Move(inbox))
        End Select
        engine.Shutdown()

        For Each mail In mails
            Console.WriteLine("Mail '" & mail.Subject & "': " & If(mail.Parent Is Nothing, "deleted", mail.Parent.FolderPath) & ", unread " & mail.UnRead & ", categories " & mail.Categories)
        Next
        Return 0
    End Function
End Module
