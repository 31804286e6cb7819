' Stand-in for the ThoughtWorks.QRCode library (its QR encoder), which no registry serves: the members that
' 031_part calls, drawing the code with the QRCoder package. Its defaults are the library's: byte mode,
' error correction M, version 7 (0 = the smallest that fits), 4 pixels a module.
Imports System.Drawing
Imports QRCoder

Namespace ThoughtWorks.QRCode.Codec

    Public Class QRCodeEncoder
        Public Enum ENCODE_MODE
            ALPHA_NUMERIC
            NUMERIC
            [BYTE]
        End Enum

        Public Enum ERROR_CORRECTION
            L
            M
            Q
            H
        End Enum

        ' QRCoder picks the densest mode the text allows, which covers the mode asked for.
        Public Property QRCodeEncodeMode As ENCODE_MODE = ENCODE_MODE.BYTE
        Public Property QRCodeErrorCorrect As ERROR_CORRECTION = ERROR_CORRECTION.M
        Public Property QRCodeVersion As Integer = 7
        Public Property QRCodeScale As Integer = 4

        Public Function Encode(content As String) As Bitmap
            Return Encode(content, Nothing)
        End Function

        ' Throws when the text does not fit the version asked for.
        Public Function Encode(content As String, encoding As System.Text.Encoding) As Bitmap
            Dim nivel = CType([Enum].Parse(GetType(QRCodeGenerator.ECCLevel), QRCodeErrorCorrect.ToString), QRCodeGenerator.ECCLevel)
            Using g As New QRCodeGenerator, datos = g.CreateQrCode(content, nivel, encoding Is System.Text.Encoding.UTF8, False, QRCodeGenerator.EciMode.Default, If(QRCodeVersion = 0, -1, QRCodeVersion)), codigo As New QRCoder.QRCode(datos)
                Return codigo.GetGraphic(QRCodeScale, Color.Black, Color.White, False)
            End Using
        End Function
    End Class
End Namespace
