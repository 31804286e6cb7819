' Stand-in for the DigitalPersona U.are.U SDK enrolment control (assembly DPCtlXUru): a plain
' UserControl keeping the settings that a form's designer gives it. No reader is driven, so no
' finger gets enrolled.
Imports DPUruNet

Namespace DPCtlXUru

    Public Class EnrollmentXControl
        Inherits System.Windows.Forms.UserControl

        Public Property CapturePriority As Constants.CapturePriority
        Public Property DisabledFingerMask As Integer
        Public Property EnrolledFingerMask As Integer
        Public Property FormatCaptureFid As Constants.Formats.Fid
        Public Property FormatEnrollmentFmd As Constants.Formats.Fmd
        Public Property MaxEnrollFingerCount As Integer
        ''' <summary>The fingerprint reader used; Nothing when none is attached.</summary>
        Public Property Reader As Object

    End Class

End Namespace
