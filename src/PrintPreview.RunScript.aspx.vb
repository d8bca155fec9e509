Imports CylazaFx40.Prelude
Imports CylazaFx40.ErrorHandler
Imports CylazaFx40.CasLink
Imports CylazaFx40.PatientAccountLib
Imports CylazaFx40.XD01Lib
Imports System.Web.UI

Partial Class EMR_PrintPreview
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

#Region " Methods "

#Region " JavaScript Logs "

    Private Sub RunScript(ByVal Script As String, Optional ByVal addScriptTag As Boolean = False)

        If (addScriptTag) Then
            ' Defers the script until the page's DOM is ready.
            Script = "$(document).ready(function() {   " & Script & "});"
        End If
        ' Time plus a random number gives each call its own key, so repeated calls are not dropped
        ' as duplicates.
        ' The page has no ScriptManager, so the block goes through the page's ClientScript, as ASP.NET does
        ' then (Mono's ScriptManager drops it).
        ClientScript.RegisterClientScriptBlock(Me.GetType, DateTime.Now.ToString("yyyyMMddHHmmss") & CStr(Rnd(1500)), Script, True)

    End Sub

#End Region

#End Region


End Class
