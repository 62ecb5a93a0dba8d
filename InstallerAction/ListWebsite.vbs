' Lists the IIS websites, a line each: WWW Site: <instance> - <name>
Option Explicit
Dim service, site
Set service = GetObject("IIS://localhost/W3SVC")
For Each site In service
    If site.Class = "IIsWebServer" Then WScript.Echo "WWW Site: " & site.Name & " - " & site.ServerComment
Next
