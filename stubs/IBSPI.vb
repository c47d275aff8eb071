' Stand-in for the host program's point-of-sale plug-in contracts (IBSPI), which no registry
' serves: only the members the plug-in implements or calls.
Namespace IBSPI

    Public Interface IIBSPI
        ReadOnly Property Name As String
    End Interface

    Public Interface iCustomerDisplay
        Sub InitCD(ByRef oTransaction As IBS_DAL.Transaction2, ByRef oDBS As BindingSource)
        Sub DisplayPOSEvent(enuCDMessageType As enumCDMessageType, obj As Object)
    End Interface

    Public Enum enumCDMessageType
        Item
        TenderAmount
        ThankYou
        Copyright
        Weight
    End Enum

    ''' <summary>Handed in by the host's weighing screen.</summary>
    Public Interface iCDWeightDisplay
        ReadOnly Property ItemDesc As String
        ReadOnly Property Weight As Decimal
        ReadOnly Property UnitPrice As Decimal
        ReadOnly Property TotValue As Decimal
    End Interface

End Namespace
