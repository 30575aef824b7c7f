' Stand-in for Microsoft Outlook's object model (Microsoft.Office.Interop.Outlook): Outlook is a host
' program that cannot run here. This is a plain in-memory Outlook: stores and folders with their ids,
' mail opened from .eml files with MimeKit, and an active explorer and inspector that the host sets.
Imports System.Runtime.InteropServices
Imports MimeKit

Namespace Microsoft.Office.Interop.Outlook

    Public Enum OlDefaultFolders
        olFolderInbox = 6
    End Enum

    Public Enum OlSaveAsType
        olTXT = 0
    End Enum

    Public Class Application
        Private ReadOnly m_session As New [NameSpace]

        ''' <summary>
        ''' In Outlook, ActiveExplorer and ActiveInspector are read-only methods that report the
        ''' windows in front; here they are properties that the host sets, and they stay Nothing
        ''' until it does.
        ''' </summary>
        Public Property ActiveExplorer As Explorer
        Public Property ActiveInspector As Inspector

        ''' <summary>
        ''' The type argument is ignored, and the one session is returned for any string; Outlook
        ''' supports only "MAPI".
        ''' </summary>
        Public Function GetNamespace(ByVal type As String) As [NameSpace]
            Return m_session
        End Function
    End Class

    Public Class Explorer
        Public Property Selection As Selection
    End Class

    Public Class Inspector
        Public Property CurrentItem As Object
    End Class

    ' Outlook's collections count from 1.
    Public Class OutlookCollection(Of T)
        Implements IEnumerable
        Protected ReadOnly m_list As New List(Of T)

        Public ReadOnly Property Count As Integer
            Get
                Return m_list.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal index As Integer) As T
            Get
                Return m_list(index - 1)
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return m_list.ToList().GetEnumerator()
        End Function
    End Class

    Public Class Selection
        Inherits OutlookCollection(Of Object)
        Public Sub New(ByVal items As IEnumerable)
            m_list.AddRange(items.Cast(Of Object)())
        End Sub
    End Class

    Public Class Items
        Inherits OutlookCollection(Of Object)
        Public Event ItemAdd(ByVal item As Object)

        Friend Sub Add(ByVal item As Object)
            m_list.Add(item)
            RaiseEvent ItemAdd(item)
        End Sub

        Friend Sub Remove(ByVal item As Object)
            m_list.Remove(item)
        End Sub
    End Class

    Public Class Folders
        Inherits OutlookCollection(Of Folder)
        Private ReadOnly m_owner As MAPIFolder

        Friend Sub New(ByVal owner As MAPIFolder)
            m_owner = owner
        End Sub

        ' Under the namespace, a new folder is the root of a new store.
        Public Function Add(ByVal name As String) As Folder
            Dim folder As New Folder(name, m_owner)
            m_list.Add(folder)
            Return folder
        End Function

        Friend Function FindById(ByVal entryId As String) As MAPIFolder
            For Each folder In m_list
                If folder.EntryID = entryId Then Return folder
                Dim found As MAPIFolder = folder.Folders.FindById(entryId)
                If found IsNot Nothing Then Return found
            Next
            Return Nothing
        End Function
    End Class

    Public Class [NameSpace]
        Public ReadOnly Property Folders As New Folders(Nothing)

        ' The folder named after the type in the first store.
        Public Function GetDefaultFolder(ByVal folderType As OlDefaultFolders) As MAPIFolder
            Dim name As String = If(folderType = OlDefaultFolders.olFolderInbox, "Inbox", folderType.ToString())
            For Each folder As Folder In Folders(1).Folders
                If folder.Name = name Then Return folder
            Next
            Throw New COMException("The default folder " & name & " was not found.")
        End Function

        Public Function GetFolderFromID(ByVal entryIDFolder As String, Optional ByVal entryIDStore As String = "") As MAPIFolder
            Dim folder As MAPIFolder = Folders.FindById(entryIDFolder)
            If folder Is Nothing OrElse (entryIDStore <> "" AndAlso folder.StoreID <> entryIDStore) Then
                Throw New COMException("The folder " & entryIDFolder & " was not found.")
            End If
            Return folder
        End Function

        ' Opens a .eml file as a mail; one that carries a text/calendar part is a meeting request,
        ' and the X-Unsent header marks a draft, as in Outlook.
        Public Function OpenSharedItem(ByVal path As String) As Object
            Dim message As MimeMessage = MimeMessage.Load(path)
            Dim isMeeting As Boolean = message.BodyParts.Any(Function(part) part.ContentType.IsMimeType("text", "calendar"))
            Dim item As MailItem = If(isMeeting, New MeetingItem, New MailItem)
            item.Subject = message.Subject
            item.Body = If(message.TextBody, "")
            For Each sender In message.From.Mailboxes.Take(1)
                item.SenderName = If(sender.Name = "", sender.Address, sender.Name)
                item.SenderEmailAddress = sender.Address
            Next
            item.To = String.Join("; ", message.To.Mailboxes.Select(Function(box) If(box.Name = "", box.Address, box.Name)))
            item.ReceivedTime = message.Date.LocalDateTime
            item.Sent = message.Headers("X-Unsent") <> "1"
            item.Categories = message.Headers("Keywords")
            For Each part In message.Attachments.OfType(Of MimePart)()
                Using content As New MemoryStream
                    part.Content.DecodeTo(content)
                    item.Attachments.Add(New Attachment(part.FileName, content.ToArray()))
                End Using
            Next
            Return item
        End Function
    End Class

    Public Class MAPIFolder
        Public ReadOnly Property Name As String
        ' The ids follow from the path, so that they stay the same from one run to the next.
        Public ReadOnly Property EntryID As String
        Public ReadOnly Property StoreID As String
        Public ReadOnly Property FolderPath As String
        Public ReadOnly Property Folders As Folders
        Public ReadOnly Property Items As New Items

        Friend Sub New(ByVal folderName As String, ByVal parentFolder As MAPIFolder)
            Name = folderName
            Folders = New Folders(Me)
            If parentFolder Is Nothing Then
                FolderPath = "\\" & folderName
                StoreID = Id("store:" & FolderPath)
            Else
                FolderPath = parentFolder.FolderPath & "\" & folderName
                StoreID = parentFolder.StoreID
            End If
            EntryID = Id(FolderPath)
        End Sub

        Private Shared Function Id(ByVal text As String) As String
            Using md5Hash = System.Security.Cryptography.MD5.Create()
                Return BitConverter.ToString(md5Hash.ComputeHash(System.Text.Encoding.UTF8.GetBytes(text))).Replace("-", "")
            End Using
        End Function
    End Class

    Public Class Folder
        Inherits MAPIFolder
        Friend Sub New(ByVal folderName As String, ByVal parentFolder As MAPIFolder)
            MyBase.New(folderName, parentFolder)
        End Sub
    End Class

    Public Class Attachment
        Private ReadOnly m_content As Byte()
        Public ReadOnly Property FileName As String

        Friend Sub New(ByVal name As String, ByVal content As Byte())
            FileName = name
            m_content = content
        End Sub

        Public Sub SaveAsFile(ByVal path As String)
            File.WriteAllBytes(path, m_content)
        End Sub
    End Class

    Public Class Attachments
        Inherits OutlookCollection(Of Attachment)
        Friend Sub Add(ByVal attachment As Attachment)
            m_list.Add(attachment)
        End Sub
    End Class

    Public Class MailItem
        Public Property Subject As String = ""
        Public Property Body As String = ""
        Public Property SenderName As String = ""
        Public Property SenderEmailAddress As String = ""
        Public Property [To] As String = ""
        ''' <summary>
        ''' ReceivedTime and Sent are read-only in Outlook; here they can be set, as OpenSharedItem
        ''' does.
        ''' </summary>
        Public Property ReceivedTime As Date
        Public ReadOnly Property EntryID As String = Guid.NewGuid().ToString("N").ToUpper()
        Public Property UnRead As Boolean = True
        Public Property Sent As Boolean
        Public Property Categories As String
        Public ReadOnly Property Attachments As New Attachments
        ' The folder that holds the item; Nothing once it is deleted or before it is filed.
        Public Property Parent As MAPIFolder

        Private m_deleted As Boolean

        ' The in-memory store keeps every change at once, so there is nothing left to write; as in
        ' Outlook, a deleted item can no longer be saved.
        Public Sub Save()
            If m_deleted Then Throw New COMException("The item has been moved or deleted.")
        End Sub

        ''' <summary>
        ''' Outlook's Delete moves an item from any folder but Deleted Items into Deleted Items;
        ''' this stub takes the item out of its folder entirely and leaves it with no Parent.
        ''' </summary>
        Public Sub Delete()
            If Parent IsNot Nothing Then Parent.Items.Remove(Me)
            Parent = Nothing
            m_deleted = True
        End Sub

        ''' <summary>
        ''' Here the same object moves and keeps its EntryID; Outlook's Move returns the moved item,
        ''' which gets a new EntryID when it goes to another store.
        ''' </summary>
        Public Function Move(ByVal destFldr As MAPIFolder) As Object
            If Parent IsNot Nothing Then Parent.Items.Remove(Me)
            Parent = destFldr
            destFldr.Items.Add(Me)
            Return Me
        End Function

        ' Writes the item as text: the header lines, a blank line and the body.
        Public Sub SaveAs(ByVal path As String, Optional ByVal type As OlSaveAsType = OlSaveAsType.olTXT)
            ' The type argument is ignored, so every call writes this text layout whatever format
            ' is asked for; Outlook writes the format that type names.
            File.WriteAllText(path, String.Format("From: {1} <{2}>{0}Sent: {3}{0}To: {4}{0}Subject: {5}{0}{0}{6}", Environment.NewLine, SenderName, SenderEmailAddress, ReceivedTime, [To], Subject, Body))
        End Sub
    End Class

    ''' <summary>
    ''' Unlike Outlook, where MeetingItem is a separate item type, here it inherits MailItem, so a
    ''' meeting request passes any check or cast for MailItem.
    ''' </summary>
    Public Class MeetingItem
        Inherits MailItem
    End Class

End Namespace
