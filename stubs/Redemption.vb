' Stand-in for Redemption's MAPIUtils, the MAPI helper library, created by the ProgId that the module
' asks for. The Outlook stand-in opens no MAPI session, so there is nothing for Cleanup to free.
Namespace Redemption
    <System.Runtime.InteropServices.ProgId("SSOutlook.SSMAPIUtils")> Public Class MAPIUtils
        Public Sub Cleanup()
        End Sub
    End Class
End Namespace
