' Stand-in for Redemption, the MAPI helper library: there is no MAPI session here, so Cleanup only logs.
Imports System.Runtime.InteropServices
Imports ElnetoShared

Namespace Redemption
    Public Interface MAPIUtils
        Sub Cleanup()
    End Interface

    <ProgId("SSOutlook.SSMAPIUtils")> Public Class SSMAPIUtils
        Implements MAPIUtils

        Public Sub Cleanup() Implements MAPIUtils.Cleanup
            Call New CLog().SaveMessage("Redemption", "Cleanup", "MAPI session cleaned up", False)
        End Sub
    End Class
End Namespace
