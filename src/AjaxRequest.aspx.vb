''' <summary>
''' ~/AjaxRequest.aspx, the requests that the prints' markup makes of the site. Its one ReqType,
''' EMR-GetDocSignature, answers the scanned signature of the doctor docode (DoctorBLL's SIG) as an
''' image, and nothing (404) for a doctor without one.
''' </summary>
Public Class AjaxRequest
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim genFun As New GenFunction
        Try
            context.Response.StatusCode = 404
            If context.Request("ReqType") & "" = "EMR-GetDocSignature" Then
                Dim dtSig As DataTable = New DoctorBLL().GetDoctorSignature(context.Request("docode") & "")
                If dtSig.Rows.Count > 0 AndAlso Not IsDBNull(dtSig.Rows(0)("SIG")) AndAlso CType(dtSig.Rows(0)("SIG"), Byte()).Length > 0 Then
                    Dim bytSig As Byte() = CType(dtSig.Rows(0)("SIG"), Byte())
                    ' The image's own type; bytes that are no image throw, are logged and answer nothing.
                    Dim imgFormat As System.Drawing.Imaging.ImageFormat
                    Using ms As New IO.MemoryStream(bytSig), imgSig As System.Drawing.Image = System.Drawing.Image.FromStream(ms)
                        imgFormat = imgSig.RawFormat
                    End Using
                    context.Response.StatusCode = 200
                    context.Response.ContentType = System.Drawing.Imaging.ImageCodecInfo.GetImageDecoders().
                        Where(Function(c) c.FormatID = imgFormat.Guid).Select(Function(c) c.MimeType).DefaultIfEmpty("image/png").First()
                    context.Response.BinaryWrite(bytSig)
                End If
            End If
        Catch ex As Exception
            genFun.AddToLogFile("Method : AjaxRequest , Exception: " & ex.Message & " Exception Path : " & context.Request.RawUrl, ex, "", "")
        End Try
    End Sub

End Class
