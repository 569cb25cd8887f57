' Stand-in for CefSharp.WinForms.ChromiumWebBrowser: the page runs in a Jint engine instead of Chromium,
' from the script for the URL's host in the "sites" folder beside this assembly, and the control draws
' the page's document.body.innerText as plain text.
Imports System.IO
Imports Jint

Namespace CefSharp.WinForms
    Public Class ChromiumWebBrowser
        Inherits Control

        Private Page As Engine
        Public ReadOnly Property JavascriptObjectRepository As New JavascriptObjectRepository

        Public Sub New(address As String)
            Load(address)
        End Sub

        Public Sub Load(url As String)
            Page = New Engine()
            Page.SetValue("bindRegistered", New Action(Of String)(
                Sub(name)
                    If JavascriptObjectRepository.Objects.ContainsKey(name) Then Page.SetValue(name, JavascriptObjectRepository.Objects(name))
                End Sub))
            Page.Execute("var window = this; var CefSharp = {BindObjectAsync: function () {" &
                         "for (var i = 0; i < arguments.length; i++) bindRegistered(String(arguments[i])); return Promise.resolve(); }};")
            Dim Site = If(url = "", "", Path.Combine(Path.GetDirectoryName(GetType(ChromiumWebBrowser).Assembly.Location), "sites", New Uri(url).Host & ".js"))
            If File.Exists(Site) Then ExecuteScriptAsync(File.ReadAllText(Site))
        End Sub

        Public Sub ExecuteScriptAsync(script As String)
            Try
                Page.Execute(script)
            Catch
            End Try
            Invalidate()
        End Sub

        Public Function EvaluateScriptAsync(script As String) As Task(Of JavascriptResponse)
            Dim Response As New JavascriptResponse
            Try
                ' Unlike CefSharp, which reports a failed script through the response's Success
                ' and Message, this stub leaves Result as Nothing and runs the script
                ' synchronously before returning an already completed task.
                Response.Result = Page.Evaluate(script).ToObject()
            Catch
            End Try
            Invalidate()
            Return Task.FromResult(Response)
        End Function

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim PageText = ""
            Try
                PageText = Page.Evaluate("document.body.innerText").ToString()
            Catch
            End Try
            e.Graphics.Clear(BackColor)
            TextRenderer.DrawText(e.Graphics, PageText, Font, ClientRectangle, ForeColor, TextFormatFlags.WordBreak)
        End Sub
    End Class
End Namespace
