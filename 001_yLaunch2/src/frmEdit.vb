Imports System.IO
Imports LibLorbetoWin.Globals

Public Class frmEdit
    Private strFilename As String = ""

    Public Sub Edit(Filename As String)
        txtTask.Text = cFile.FileOnly(Filename, True)
        ' Tag holds the name as loaded, so a rename can be detected on save.
        txtTask.Tag = txtTask.Text
        strFilename = Filename
        cFile.ReadUnicodeForced(strFilename, TextBox1.Text)
    End Sub

    Private Sub cmdSave_Click(sender As Object, e As EventArgs) Handles cmdSave.Click
        Dim fnCheck As String

        ' If the task name has changed
        If Not cFile.StripBadFileChar(txtTask.Text) = txtTask.Tag.ToString Then

            'Get new filename
            fnCheck = Path.Combine(cFile.PathOnly(strFilename), cFile.StripBadFileChar(txtTask.Text) & "." & cFile.ExtOnly(strFilename))
            ' Another task's file is never overwritten; the dialog stays open for another name.
            If cFile.FileExists(fnCheck) Then
                MsgBox(fnCheck & " already exists. Cancelled.", MsgBoxStyle.Critical)
                Exit Sub
            End If
            ' The old file is erased; the write below creates the renamed file with the old
            ' extension.
            cFile.EraseFile(strFilename)
            strFilename = fnCheck

        End If
        cFile.WriteUnicodeForced(strFilename, TextBox1.Text)
        ' Close ends ShowDialog without disposing this form instance; under Mono, only hiding it
        ' leaves the main form disabled.
        Me.Close()
    End Sub

    Private Sub frmEdit_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    End Sub

End Class
