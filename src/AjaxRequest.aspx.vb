Imports Datamate.Mediware.CAS.Domain
Imports Datamate.Mediware.CAS.Core

'AjaxRequest.aspx (mapped in web.config): ReqType=EMR-GetDocSignature&docode= answers with the doctor's signature image.
Public Class AjaxRequest
    Implements IHttpHandler

    Public ReadOnly Property IsReusable As Boolean Implements IHttpHandler.IsReusable
        Get
            Return True
        End Get
    End Property

    ''' <summary>
    ''' Only ReqType EMR-GetDocSignature runs the query. Any other request keeps dtDoctor an empty
    ''' table and gets 404.
    ''' </summary>
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest
        Dim oCriteria As New Criteria
        Dim dtDoctor As New DataTable
        If context.Request("ReqType") = "EMR-GetDocSignature" Then
            ' The empty logical operator becomes AND, so the query ends WHERE true AND DoCode =
            ' @p0, with docode as @p0.
            oCriteria.Add("DoCode", "=", context.Request("docode"), "")
            dtDoctor = New DoctorBLL().RetrieveAsDt(oCriteria, "")
        End If
        ' AndAlso skips the column read when no row came back. A doctor whose signature is NULL
        ' also gets 404.
        If dtDoctor.Rows.Count > 0 AndAlso Not IsDBNull(dtDoctor.Rows(0)("doc_signature")) Then
            context.Response.ContentType = dtDoctor.Rows(0)("doc_signaturetype").ToString()
            context.Response.BinaryWrite(dtDoctor.Rows(0)("doc_signature"))
        Else
            context.Response.StatusCode = 404
        End If
    End Sub
End Class
