' Creates an IIS website on the next free instance number:
' cscript MakeWebsite.vbs -r <root folder> -t <name> -o <port>
Option Explicit
Dim args, i, rootPath, siteName, port, service, site, root, instance
Set args = WScript.Arguments
For i = 0 To args.Count - 2
    Select Case LCase(args(i))
        Case "-r": rootPath = args(i + 1)
        Case "-t": siteName = args(i + 1)
        Case "-o": port = args(i + 1)
    End Select
Next
Set service = GetObject("IIS://localhost/W3SVC")
instance = 1
On Error Resume Next
Do
    Err.Clear
    Set site = GetObject("IIS://localhost/W3SVC/" & instance)
    If Err.Number <> 0 Then Exit Do
    instance = instance + 1
Loop
On Error GoTo 0
Set site = service.Create("IIsWebServer", instance)
site.ServerComment = siteName
site.ServerBindings = Array(":" & port & ":")
site.SetInfo
Set root = site.Create("IIsWebVirtualDir", "ROOT")
root.Path = rootPath
root.SetInfo
root.AppCreate True
site.Start
WScript.Echo "WWW Site: " & instance & " - " & siteName
