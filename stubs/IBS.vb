' Stand-in for the host program (IBS), which is not rebuilt: only what the plug-in reads of it.
Namespace IBS

    Public Module Main
        Public ReadOnly oApp As New App
    End Module

    Public Class App
        Public Property AppDesktop As Form
        Public Property AppName As String = "POS"
        Public ReadOnly Property UserInfo As New UserInfo
    End Class

    Public Class UserInfo
        Public Property IsDealer As Boolean
    End Class

    ''' <summary>The host's tender screen: the amount due and the change.</summary>
    Public Class frmTendered
        Public Property Amount As Decimal
        Public Property Change As Decimal
        Public Property oDecimalAccuracy As NORVORA.DecimalAccuracy
    End Class

End Namespace
