' Stand-in for Redemption's MAPIUtils, made by CreateObject through its ProgId. This stand-in
' opens no MAPI session, so Cleanup has nothing to release.
Imports System.Runtime.InteropServices

Namespace Redemption
    <ProgId("SSOutlook.SSMAPIUtils")> _
    Public Class MAPIUtils
        Public Sub Cleanup()
        End Sub
    End Class
End Namespace
