' Stand-in for the host program's data classes (IBS_DAL), which no registry serves: only the
' members the plug-in reads.
Namespace IBS_DAL

    Public Class Item
        Public Property Description As String
        Public Property Qty As Decimal
        Public Property PriceTI As Decimal

        Public ReadOnly Property TotValueTI As Decimal
            Get
                Return Qty * PriceTI
            End Get
        End Property
    End Class

    ''' <summary>A sale. Whoever creates it sets its decimal accuracies.</summary>
    Public Class Transaction2
        Public ReadOnly Property TransactionLines As New NORVORA.mySortableBindingList(Of Item)
        Public Property DAQty As NORVORA.DecimalAccuracy
        Public Property DAUnitPrice As NORVORA.DecimalAccuracy
        Public Property DALineTotals As NORVORA.DecimalAccuracy
    End Class

End Namespace
