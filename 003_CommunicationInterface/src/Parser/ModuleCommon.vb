Namespace Global.Common

    ''' <summary>
    ''' Values shared by all the scales.
    ''' </summary>
    Friend Module ModuleCommon

        ''' <summary>
        ''' Counter of the scales created: each new scale takes the next value as its number.
        ''' </summary>
        Public NumBil As Integer = 0

        ''' <summary>
        ''' Polling command sent to the scale when none is configured.
        ''' </summary>
        Public Const DefaultCommunicationCommand As String = "READ"

    End Module

End Namespace
