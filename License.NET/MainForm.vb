Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO

Module Globals

    Public Sub SetErr(ByVal ex As Exception)
        ' Any error while showing the message is ignored, so reporting never throws.
        On Error Resume Next
        MsgBox(ex.ToString)
    End Sub
End Module

''' <summary>
''' The main form class.
''' </summary>
Public Class MainForm

#Region " Class Constructor "

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#End Region

#Region " Class Constants, Variables and Properties "

    Private FileReplaceCount As Integer
    Private IsProcessing As Boolean = False
    Private IsCanceled As Boolean = False

#End Region

#Region " Class Methods, Event Handlers "

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Try

            'Load the local drives
            lstDrive.DataSource = Directory.GetLogicalDrives()
            ' C:\ is selected by default only when that drive exists.
            Dim select_index As Integer = lstDrive.Items.IndexOf("C:\")
            If select_index <> -1 Then
                lstDrive.SelectedIndex = select_index
            End If

            'Set the text
            lblText1.Text = "There may be multiple copies of the license file on disk. Please " & _
                            "choose the drives where you have projects built with the selected " & _
                            "software component. These drives will be searched for license files " & _
                            "and each file will be updated with the new license key. There was a " & _
                            "demo version key installed with the software setup. Do NOT type in " & _
                            "an invalid key as this will cause even the demo version to not function."

            'Load the components
            cboSoftware.Items.Clear()
            ' The order of these items fixes which license file name cmdOK_Click searches for.
            cboSoftware.Items.Add("GbSchedule.NET")
            cboSoftware.Items.Add("GbCommonLists.NET")

            'Select the first index (if it exists)
            cboSoftware.SelectedIndex = 0

        Catch ex As Exception
            SetErr(ex)
        End Try

    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

        'Disable the form
        txtLicense.Enabled = False
        cboSoftware.Enabled = False
        lstDrive.Enabled = False
        cmdOK.Enabled = False
        ' Cancel stays enabled during the update, and its new label shows that a click now
        ' stops the search.
        cmdCancel.Text = "&Cancel"

        Try

            If cboSoftware.SelectedIndex = -1 Then
                MsgBox("There was no software specified!", MsgBoxStyle.Exclamation, "Error!")
                ' Exit Try skips to the end, so the controls are always enabled again.
                Exit Try
            End If

            If txtLicense.Text.Trim = "" Then
                MsgBox("There was no license specified!", MsgBoxStyle.Exclamation, "Error!")
                Exit Try
            End If

            If lstDrive.SelectedItems.Count = 0 Then
                MsgBox("There were no drives specified!", MsgBoxStyle.Exclamation, "Error!")
                Exit Try
            End If

            ' These indexes must match the order the items are added in MainForm_Load.
            If cboSoftware.SelectedIndex = 0 Then

                'Replace the license keys on all instances of the Schedule license
                ReplaceKeys(txtLicense.Text.Trim, "Dormevo.Controls.Schedule.lic")

            ElseIf cboSoftware.SelectedIndex = 1 Then

                'Replace the license keys on all instances of the ListView license
                ReplaceKeys(txtLicense.Text.Trim, "Dormevo.Controls.ListView.lic")

            End If

        Catch ex As Exception
            SetErr(ex)
        End Try

        'Enable the form
        txtLicense.Enabled = True
        cboSoftware.Enabled = True
        lstDrive.Enabled = True
        cmdOK.Enabled = True
        cmdCancel.Text = "&Close"

    End Sub

    Private Sub cmdCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdCancel.Click

        Try
            ' IsProcessing is True only while ReplaceKeys runs, so during a search this button
            ' asks to stop instead of closing the form.
            If IsProcessing Then
                IsCanceled = True
            Else
                Me.Close()
            End If

        Catch ex As Exception
            SetErr(ex)
        End Try

    End Sub

    Private Sub ReplaceKeys(ByVal key As String, ByVal licenseFilename As String)

        ' Clears any cancel left over from earlier, so a new search doesn't stop at once.
        IsCanceled = False

        'Process
        IsProcessing = True

        Cursor.Current = Cursors.WaitCursor

        Try

            'Reset file update count
            FileReplaceCount = 0

            'Loop through all the drives
            For Each ds As String In lstDrive.SelectedItems
                ' FileReplaceCount adds up across all selected drives.
                ProcessDirectory(ds, key, licenseFilename)
            Next

            If IsCanceled Then
                MsgBox("Operation cancelled. There were " & FileReplaceCount & " license file(s) updated.", MsgBoxStyle.Information, "Cancelled!")
            Else
                MsgBox("There were " & FileReplaceCount & " license file(s) updated.", MsgBoxStyle.Information, "License Update")
            End If

            IsCanceled = False

        Catch ex As Exception
            SetErr(ex)
        End Try

        Cursor.Current = Cursors.Default

        'Finished
        IsProcessing = False

    End Sub

    ''' <summary>
    ''' Replaces a license key on all relevant files.
    ''' </summary>
    ''' <param name="targetDirectory">The directory where files are replaced.</param>
    ''' <param name="key">The key to replace.</param>
    ''' <param name="licenseFilename">The license file to search and replace.</param>
    ''' <remarks>This recursively delves into the file system to search files for replacing.</remarks>
    Public Sub ProcessDirectory(ByVal targetDirectory As String, ByVal key As String, ByVal licenseFilename As String)

        ' Lets the message loop run between directories, so a click on Cancel can set
        ' IsCanceled while this search runs on the UI thread.
        Application.DoEvents()

        Try

            ' If this folder's files can't be listed, the error is swallowed and its
            ' subdirectories are still searched.
            Try
                'Process files in this directory
                Dim fileEntries As String() = Directory.GetFiles(targetDirectory)
                Dim fileName As String
                For Each fileName In fileEntries

                    ' Case-insensitive suffix match on the full path, so
                    ' "D:\Proj\bin\dormevo.controls.schedule.lic" matches
                    ' "Dormevo.Controls.Schedule.lic".
                    If fileName.ToLower.EndsWith(licenseFilename.ToLower) Then
                        ProcessFile(fileName, key)
                        If IsCanceled Then Exit Sub
                    End If

                Next
            Catch
            End Try

            'Recurse into subdirectories of this directory
            Dim subdirectoryEntries As String()
            ' A folder whose subdirectories can't be listed ends only this branch, so the
            ' search goes on with its siblings.
            Try
                subdirectoryEntries = Directory.GetDirectories( _
              targetDirectory)
            Catch
                Exit Sub
            End Try

            Dim subdirectory As String
            For Each subdirectory In subdirectoryEntries
                ProcessDirectory(subdirectory, key, licenseFilename)
                ' Checked after each subdirectory returns, so a cancel seen deeper unwinds
                ' this level too.
                If IsCanceled Then Exit Sub
            Next

        Catch ex As Exception
            SetErr(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Processes a file and attempts to rewrite it.
    ''' </summary>
    ''' <param name="path">The path of the file to rewrite.</param>
    ''' <param name="key">The key to save.</param>
    ''' <remarks>The new file is written beside the old one first, so a failed write leaves the old file in place.</remarks>
    Public Sub ProcessFile(ByVal path As String, ByVal key As String)

        ' Any failure leaves the file uncounted and the search continues.
        Try

            'Attempt to remove the readonly attributes
            Dim file_info As New FileInfo(path)
            ' Setting only Archive clears ReadOnly, Hidden and System, which would otherwise
            ' make the delete fail.
            file_info.Attributes = FileAttributes.Archive

            'Save the new text file beside the old one
            Dim s As New StreamWriter(path & ".new")
            ' The file then holds only the key text, with no line break.
            s.Write(key)
            s.Close()

            'Delete the old file and put the new one in its place
            File.Delete(path)
            File.Move(path & ".new", path)

            'File was written ok
            FileReplaceCount += 1

        Catch ex As Exception
            ' While the old file is still there, the partly written new one is dropped.
            If File.Exists(path) Then File.Delete(path & ".new")
        End Try

    End Sub

#End Region

End Class
