Public Class Sip
    Private Enum SIPStatus
        SIPF_OFF = &H0
        SIPF_ON = &H1
    End Enum

    ' Imported functions from CoreDll.dll
    <System.Runtime.InteropServices.DllImport("coredll.dll")> _
    Private Shared Function SipShowIM(ByVal i As SIPStatus) As Integer
    End Function

    ' Show input panel.
    Public Shared Sub Show()
        SipShowIM(SIPStatus.SIPF_ON)
    End Sub
    ' Hide input panel.
    Public Shared Sub Hide()
        SipShowIM(SIPStatus.SIPF_OFF)
    End Sub
End Class
