' Stops and deletes an IIS website: cscript DeleteWebsite.vbs <site instance>
Option Explicit
Dim service, site
Set site = GetObject("IIS://localhost/W3SVC/" & WScript.Arguments(0))
site.Stop
Set service = GetObject("IIS://localhost/W3SVC")
service.Delete "IIsWebServer", WScript.Arguments(0)
