''' <summary>
''' Read-only SMS and PCS existence flags; other assemblies can create only the all-False default.
''' </summary>
Public Structure PcsSmsProductIDExistsResult

    Public ReadOnly ExistsInSms As Boolean

    Public ReadOnly ExistsInPcs As Boolean

    Friend Sub New(blnExistsInSms As Boolean, blnExistsInPcs As Boolean)
        Me.ExistsInSms = blnExistsInSms
        Me.ExistsInPcs = blnExistsInPcs
    End Sub

End Structure
