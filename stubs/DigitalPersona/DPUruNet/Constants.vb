' Stand-in for the DigitalPersona U.are.U SDK (assembly DPUruNet): the Constants enums with the
' members that the code names. No fingerprint device is driven here.
Namespace DPUruNet

    Public NotInheritable Class Constants

        Public Enum ResultCode
            DP_SUCCESS = 0
            DP_DEVICE_FAILURE
            DP_TOO_SMALL_AREA = 96075878
        End Enum

        Public Enum CapturePriority
            DP_PRIORITY_COOPERATIVE = 1
        End Enum

        Public Enum CaptureProcessing
            DP_IMG_PROC_DEFAULT = 0
        End Enum

        Public Enum CaptureQuality
            DP_QUALITY_CANCELED = 1
        End Enum

        Public Enum ReaderStatuses
            DP_STATUS_READY = 0
            DP_STATUS_BUSY
            DP_STATUS_NEED_CALIBRATION
        End Enum

        Public NotInheritable Class Formats
            ''' <summary>Fingerprint image formats.</summary>
            Public Enum Fid
                ANSI_381_2004 = 1
                ANSI381_2004 = ANSI_381_2004
            End Enum

            ''' <summary>Fingerprint minutiae (template) formats.</summary>
            Public Enum Fmd
                ANSI_378_2004 = 1
                ANSI = ANSI_378_2004
            End Enum
        End Class

    End Class

End Namespace
