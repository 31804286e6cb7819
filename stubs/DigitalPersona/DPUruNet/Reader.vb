' Stand-in for the DigitalPersona U.are.U SDK (assembly DPUruNet): the reader, capture and matching
' classes with the members that the login forms (069, 071) call, and the identification control
' that 069 declares (namespace DPCtlUruNet). A device is not rebuilt: no reader is attached here, so
' GetReaders finds none and the forms go on with user and password.
Namespace DPUruNet

    Public Class ReaderCollection
        Inherits List(Of Reader)

        ''' <summary>The readers attached to this machine: none.</summary>
        Public Shared Function GetReaders() As ReaderCollection
            Return New ReaderCollection
        End Function
    End Class

    Public Class Reader
        Implements IDisposable

        Public Delegate Sub CaptureCallback(captureResult As CaptureResult)
        Public Event On_Captured As CaptureCallback

        Public ReadOnly Property Capabilities As New ReaderCapabilities
        Public ReadOnly Property Status As New ReaderStatus

        ' Without a device every operation answers a device failure.
        Public Function Open(priority As Constants.CapturePriority) As Constants.ResultCode
            Return Constants.ResultCode.DP_DEVICE_FAILURE
        End Function

        Public Function GetStatus() As Constants.ResultCode
            Return Constants.ResultCode.DP_DEVICE_FAILURE
        End Function

        Public Function CaptureAsync(format As Constants.Formats.Fid, processing As Constants.CaptureProcessing, resolution As Integer) As Constants.ResultCode
            Return Constants.ResultCode.DP_DEVICE_FAILURE
        End Function

        Public Sub Calibrate()
        End Sub

        Public Sub CancelCapture()
        End Sub

        Public Sub Reset()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class ReaderCapabilities
        Public ReadOnly Property Resolutions As Integer() = {500}
    End Class

    Public Class ReaderStatus
        Public Property Status As Constants.ReaderStatuses = Constants.ReaderStatuses.DP_STATUS_READY
    End Class

    ''' <summary>A captured fingerprint image.</summary>
    Public Class Fid
        Public Property Bytes As Byte()
    End Class

    Public Class CaptureResult
        Public Property Data As Fid
        Public Property ResultCode As Constants.ResultCode
        Public Property Quality As Constants.CaptureQuality
    End Class

    ''' <summary>A fingerprint template as stored (usuarioshuella.huella).</summary>
    Public Class Fmd
        Public ReadOnly Property Bytes As Byte()
        Public ReadOnly Property Format As Constants.Formats.Fmd
        Public ReadOnly Property Version As String

        Public Sub New(bytes As Byte(), format As Constants.Formats.Fmd, version As String)
            Me.Bytes = bytes
            Me.Format = format
            Me.Version = version
        End Sub
    End Class

    Public Class DataResult(Of T)
        Public Property ResultCode As Constants.ResultCode
        Public Property Data As T
    End Class

    Public Class CompareResult
        Public Property ResultCode As Constants.ResultCode
        ''' <summary>Dissimilarity: 0 for the same finger, Integer.MaxValue for no match.</summary>
        Public Property Score As Integer
    End Class

    Public NotInheritable Class FeatureExtraction
        ' Minutiae extraction is the SDK's engine, not rebuilt: the image's bytes stand for its template.
        Public Shared Function CreateFmdFromFid(fid As Fid, format As Constants.Formats.Fmd) As DataResult(Of Fmd)
            If fid Is Nothing OrElse fid.Bytes Is Nothing Then Return New DataResult(Of Fmd) With {.ResultCode = Constants.ResultCode.DP_TOO_SMALL_AREA}
            Return New DataResult(Of Fmd) With {.ResultCode = Constants.ResultCode.DP_SUCCESS, .Data = New Fmd(fid.Bytes, format, "1.0.0")}
        End Function
    End Class

    Public NotInheritable Class Comparison
        Public Shared Function Compare(fmd1 As Fmd, view1 As Integer, fmd2 As Fmd, view2 As Integer) As CompareResult
            Dim igual As Boolean = fmd1.Bytes IsNot Nothing AndAlso fmd2.Bytes IsNot Nothing AndAlso fmd1.Bytes.SequenceEqual(fmd2.Bytes)
            Return New CompareResult With {.ResultCode = Constants.ResultCode.DP_SUCCESS, .Score = If(igual, 0, Integer.MaxValue)}
        End Function
    End Class

End Namespace

Namespace DPCtlUruNet

    ''' <summary>The SDK's identification control: a plain control, no reader is driven.</summary>
    Public Class IdentificationControl
        Inherits System.Windows.Forms.UserControl
    End Class

End Namespace
