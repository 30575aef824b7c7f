Namespace SaveAsPDFShared
    ''' <summary>
    ''' A watched Outlook folder as saved in the settings: its name and the ids that find it.
    ''' </summary>
    Public Class CFolder
        Public Name As String
        Public EntryId As String
        Public StoreId As String
    End Class
End Namespace
