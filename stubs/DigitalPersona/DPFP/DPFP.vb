' Stand-in for the DigitalPersona One Touch fingerprint SDK (DPFP): the members that the code calls. No
' reader is driven here, so the verification control never captures a finger by itself; a feature set and
' a template are the bytes they are read from, and a finger verifies against a template of the same bytes.
Namespace DPFP

    Public Class FeatureSet
        Friend Datos As Byte() = {}

        Public Sub DeSerialize(datos As Byte())
            Me.Datos = datos
        End Sub
    End Class

    Public Class Template
        Friend Datos As Byte() = {}

        Public Sub DeSerialize(datos As Byte())
            Me.Datos = datos
        End Sub
    End Class

End Namespace

Namespace DPFP.Gui

    Public Enum EventHandlerStatus
        Success
        Failure
    End Enum

End Namespace

Namespace DPFP.Gui.Verification

    ''' <summary>The reader's verification control: raises OnComplete with the features of each finger read.</summary>
    Public Class VerificationControl
        Inherits UserControl

        Public Delegate Sub _OnComplete(Control As Object, FeatureSet As DPFP.FeatureSet, ByRef EventHandlerStatus As DPFP.Gui.EventHandlerStatus)

        Public Event OnComplete As _OnComplete

        Public Property ReaderSerialNumber As String = ""
    End Class

End Namespace

Namespace DPFP.Verification

    Public Class Verification

        Public Class Result
            Public Property Verified As Boolean
        End Class

        Public Sub Verify(FeatureSet As DPFP.FeatureSet, Template As DPFP.Template, ByRef Result As Result)
            Result.Verified = FeatureSet.Datos.Length > 0 AndAlso FeatureSet.Datos.SequenceEqual(Template.Datos)
        End Sub
    End Class

End Namespace
